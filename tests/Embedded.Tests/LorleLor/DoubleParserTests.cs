using global::LorleLor.Math;
using Xunit;

namespace Embedded.Tests.LorleLor
{
    public class DoubleParserTests
    {
        [Fact]
        public void FormulaIsEvaluatedWithItsVariables()
        {
            var parser = new DoubleParser();
            parser.AddVariable("Me", 655.35);
            Assert.Equal(1.0, parser.Evaluate("Me/655.35"), 9);
            parser.SetVariableValue("me", 4);
            Assert.Equal(-7.0, parser.Evaluate("-(Me + 3) * 2 ^ 2 / 4 - 0"), 9);
            parser.AddVariable("Ch1.Dev1.Tag1", 10);
            Assert.Equal(15.0, parser.Evaluate("[Ch1.Dev1.Tag1]+Me%3*5"), 9);
        }

        [Fact]
        public void BadFormulaOrUnknownVariableGivesNaN()
        {
            var parser = new DoubleParser();
            parser.AddVariable("Me", 1);
            Assert.True(double.IsNaN(parser.Evaluate("")));
            Assert.True(double.IsNaN(parser.Evaluate("Me*(2")));
            Assert.True(double.IsNaN(parser.Evaluate("Me*X")));
            parser.ClearVariables();
            Assert.True(double.IsNaN(parser.Evaluate("Me")));
        }

        [Fact]
        public void VariablesOfAFormulaAreListedOnce()
        {
            Assert.Equal(new[] { "A.b", "Ch 1", "Me" }, DoubleParser.GetVariables("A.b*1.5e3+[Ch 1]-Me/a.B"));
        }
    }
}
