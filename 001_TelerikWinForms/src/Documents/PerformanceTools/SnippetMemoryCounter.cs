/*
 * Holds fields for a named snippet's memory tally (byte total, start reading, hit count and start
 * flags); the constructor, Start, Stop and End have empty bodies and assign none of them.
 */
namespace Telerik.WinForms.Documents.PerformanceTools
{
    public class SnippetMemoryCounter
    {
        private long totalMemory;
        /// <summary>
        /// Widens the long total to double, which is exact up to 2^53 bytes.
        /// </summary>
        public double TotalMemory
        {
            get
            {
                return this.totalMemory;
            }
        }

        private ILogger logger;
        private string snippetName;
        private bool isStartCalled;
        private long currentStartMemory;
        private bool hasBeenStarted;
        private int hitCounter;

        public SnippetMemoryCounter(string snippetName)
        {
        }

        public void Start()
        {
        }

        public void Stop()
        {
        }

        public void End()
        {
        }
    }
}
