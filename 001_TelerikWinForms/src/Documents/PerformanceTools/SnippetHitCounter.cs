/*
 * Holds a snippet name, a logger and a hit total; the constructor, Call and End have empty bodies
 * and assign none of them.
 */
namespace Telerik.WinForms.Documents.PerformanceTools
{
    public class SnippetHitCounter
    {
        private ILogger logger;
        private string snippetName;
        private int totalHitCounter;

        public SnippetHitCounter(string snippetName)
        {
        }

        public void Call()
        {
        }

        public void End()
        {
        }
    }
}
