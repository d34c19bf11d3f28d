using System.IO;
using HostRunner;
using OISTextManipulationMethods;
using Xunit;

namespace CSharp.Tests
{
    public class TextManipulationTests
    {
        static HostResult Run(string activity, params string[] arguments)
        {
            return Host.Invoke(typeof(OISReplaceText).Assembly, activity, arguments);
        }

        [Fact]
        public void ReplaceTextPlain()
        {
            Assert.Equal("hello there", Run("Replace Text", "Input Text=hello world", "Find Text=world", "Replace Text=there")["Result Text"]);
        }
    }
}
