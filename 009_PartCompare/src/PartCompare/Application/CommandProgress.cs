using System;

namespace PartCompare.Application
{
    /// <summary>
    /// Plain holder for a progress report. The constructor stores values as given, with no range
    /// check, so Progress may exceed MaxProgress or be negative.
    /// </summary>
    public sealed class CommandProgress
    {
        /// <summary>
        /// Gets or sets the maximum progress.
        /// </summary>
        public int MaxProgress { get; set; }

        /// <summary>
        /// Gets or sets the progress.
        /// </summary>
        public int Progress { get; set; }

        /// <summary>
        /// Gets or sets the status.
        /// </summary>
        public string Status { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="CommandProgress" /> class.
        /// </summary>
        /// <param name="maxProgress">The maximum progress.</param>
        /// <param name="progress">The progress.</param>
        /// <param name="status">The status.</param>
        public CommandProgress(int maxProgress, int progress, string status)
        {
            MaxProgress = maxProgress;
            Progress = progress;
            Status = status;
        }
    }
}
