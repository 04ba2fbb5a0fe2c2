/*
 * Sink that receives log entries as plain strings.
 */
namespace Telerik.WinForms.Documents.PerformanceTools
{
    public interface ILogger
    {
        void Log(string logEntry);
    }
}
