using System;

namespace Evmetix.LogInterface
{
    /// <summary>
    /// The logger that the libraries and programs write to; FileLoggerImpl implements it.
    /// </summary>
    public interface ILogger
    {
        void info(string message);
        void error(string message);
        void error(string message, Exception exception);
    }
}
