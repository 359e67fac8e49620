using System;
using Xunit;

namespace Tests
{
    public class LauncherTests
    {
        static readonly Type Program = typeof(GameLink).Assembly.GetType("Program");

        [Fact]
        public void AnArgumentEndsTheLauncherWithCodeTwo()
        {
            Assert.Equal(2, Messages.Call(Program, "Main", (object)new[] { "x" }));
        }

        [Fact]
        public void WithoutTheGameFilesItAsksForTheCompleteZip()
        {
            object code = null;
            var shown = Messages.Answer(() => code = Messages.Call(Program, "Main", (object)new string[0]));
            Assert.Equal(1, code);
            Assert.Contains("Please extract the complete ZIP", Assert.Single(shown));
        }
    }
}
