using System.IO;
using EvnoTec.ZaldeLix.Runtime;
using Xunit;

namespace ZaldeLix.Tests
{
    public class Sample
    {
        public static int Runs;

        [CommandMethod("TESTS", "Hello", CommandFlags.Modal)]
        public void Hello()
        {
            Runs++;
        }
    }

    public class CommandLineTests
    {
        [Fact]
        public void LoopRunsRegisteredCommandsAnswersUnknownAndEndsAtQuit()
        {
            CommandLine.Register(typeof(Sample).Assembly);
            var output = new StringWriter();
            CommandLine.Loop(new StringReader("hello\nNOPE\nquit\nhello\n"), output);
            Assert.Equal(1, Sample.Runs);
            Assert.Contains("Unknown command \"NOPE\".", output.ToString());
        }
    }
}
