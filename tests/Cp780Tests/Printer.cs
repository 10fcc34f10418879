using System;
using System.IO;
using Xunit;

// The tests share one printer and one output file setting, so they run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Cp780Tests
{
    static class Printer
    {
        /// <summary>
        /// Points what the printer prints (CP780_OUT) at a new empty file and returns its path.
        /// </summary>
        public static string NewOutput()
        {
            string path = Path.GetTempFileName();
            Environment.SetEnvironmentVariable("CP780_OUT", path);
            return path;
        }

        /// <summary>
        /// What each test program prints on either button.
        /// </summary>
        public static readonly string[] TwoPageJob =
        {
            "line (0,0)-(100,100)",
            "line (100,100)-(100,0)",
            "line (100,0)-(0,0)",
            "start document \"\"",
            "start page 1, length 200",
            "end page 1",
            "start page 2, length 100",
            "text \"UnicodeOUT\"",
            "escape 1B 45",
            "end page 2",
            "end document",
        };
    }
}
