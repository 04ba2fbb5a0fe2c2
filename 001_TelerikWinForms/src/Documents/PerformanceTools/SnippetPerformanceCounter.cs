/*
 * Holds fields for timing a named snippet (a millisecond total, the current start time, a hit
 * count and start flags); the constructor, Start, Stop and End have empty bodies and assign none
 * of them.
 */
using System;

namespace Telerik.WinForms.Documents.PerformanceTools
{
    public class SnippetPerformanceCounter
    {
        private double totalMilliseconds;

        private ILogger logger;
        private string snippetName;
        private bool isStartCalled;
        private DateTime currentStartTime;
        private bool hasBeenStarted;
        private int hitCounter;

        public SnippetPerformanceCounter(string snippetName)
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

        /// <summary>
        /// Nothing shown assigns totalMilliseconds, so this returns its default of 0.
        /// </summary>
        public double TotalMilliseconds
        {
            get
            {
                return this.totalMilliseconds;
            }
        }
    }
}
