/*
 * Hands out increasing annotation IDs shared by the whole process, under a lock, starting at
 * int.MinValue + 1.
 */
namespace Telerik.WinForms.Documents.Model
{
    internal static class AnnotationIdGenerator
    {
        static int lastId = int.MinValue;
        static readonly object LockObject = new object();

        public static int GetNext()
        {
            lock (LockObject)
            {
                lastId++;
                return lastId;
            }
        }
    }
}
