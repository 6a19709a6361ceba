using System;
using RenmeLix.Analysis;
using Xunit;

namespace RenmeLix.Analysis.Tests
{
	/// <summary>
	/// The formula parser and the operators it builds, through the analysis' formula engine.
	/// </summary>
	[Collection("Install")]
	public class FormulaParserTests : IDisposable
	{
		private readonly CVAnalysis _analysis = new CVAnalysis(null, null, true);

		public void Dispose()
		{
			_analysis.Dispose();
		}

		private object Compute(string formula)
		{
			return _analysis.CreateFormula(formula).Execute();
		}

		[Theory]
		[InlineData("2 + 3 * 4", 14.0)]
		[InlineData("(2 + 3) * 4", 20.0)]
		[InlineData("10 - 3 - 2", 5.0)]          // operators of one priority group from the left
		[InlineData("12 / 3 / 2", 2.0)]
		[InlineData("-2 * 3", -6.0)]             // a leading minus is the negation
		[InlineData("2 * -3 + 1", -5.0)]
		[InlineData("2 ^ 3 * 2", 16.0)]
		[InlineData("Sqrt(16) + Abs(0 - 2)", 6.0)]
		[InlineData("Round(Pi, 2)", 3.14)]
		public void ArithmeticFollowsPriorities(string formula, double expected)
		{
			Assert.Equal(expected, Convert.ToDouble(Compute(formula)), 10);
		}

		[Theory]
		[InlineData("1 < 2 And 3 > 4", false)]
		[InlineData("1 < 2 Or 3 > 4", true)]
		[InlineData("Not (1 = 2)", true)]
		[InlineData("If(2 >= 2, True, False)", true)]
		[InlineData("IfThenElse(1 <> 1, Then(True), Else(False))", false)]
		public void LogicAndConditions(string formula, bool expected)
		{
			Assert.Equal(expected, Convert.ToBoolean(Compute(formula)));
		}

		[Fact]
		public void TextFunctionsAndQuotes()
		{
			Assert.Equal("ab", Compute("Concat(\"a\", \"b\")"));
			Assert.Equal("say \"hi\"", Compute("\"say \"\"hi\"\"\""));
			Assert.Equal("abc", Compute("Left(\"abcdef\", 3)"));
		}

		[Theory]
		[InlineData("Sum(1, 2, 3)", 6.0)]
		[InlineData("Mean(2, 4, 9)", 5.0)]
		[InlineData("Max(4, 9, 2)", 9.0)]
		[InlineData("Min(4, 9, 2)", 2.0)]
		[InlineData("Median(5, 1, 3, 2)", 2.5)]
		[InlineData("Var(2, 4, 4, 4, 5, 5, 7, 9)", 4.0)]     // of the whole population
		[InlineData("StdDev(2, 4, 4, 4, 5, 5, 7, 9)", 2.0)]
		public void StatisticsOverAListOfValues(string formula, double expected)
		{
			Assert.Equal(expected, Convert.ToDouble(Compute(formula)), 10);
		}

		[Fact]
		public void FormulaTextIsNormalisedAndKeepsComments()
		{
			ICVFormulaParser parser = _analysis.CreateFormulaParser();
			ICVFormula formula = parser.Parse("sum(1,2)*2 ' doubled");
			Assert.True(parser.Success);
			Assert.Equal("Sum ( 1, 2 ) * 2' doubled", formula.FormattedString);
			Assert.Equal("Sum ( 1, 2 ) * 2", formula.FormulaString);
		}

		[Theory]
		[InlineData("Foo(1)", typeof(CVFormulaUnknownIdentifierException))]
		[InlineData("Sqrt(1, 2)", typeof(CVFormulaArgumentCountException))]
		[InlineData("Left(\"a\")", typeof(CVFormulaArgumentCountException))]
		[InlineData("(1 + 2", typeof(CVFormulaExpectedException))]
		[InlineData("1 + 2)", typeof(CVFormulaUnexpectedException))]
		[InlineData("1 + * 2", typeof(CVFormulaArgumentExpectedException))]
		[InlineData("1 2", typeof(CVFormulaSyntaxErrorException))]
		[InlineData("{Choice}", typeof(CVFormulaNotSelectedException))]
		public void ParseErrorsAreReportedNotThrown(string text, Type errorType)
		{
			ICVFormulaParser parser = _analysis.CreateFormulaParser();
			ICVFormula formula = parser.Parse(text);
			Assert.False(parser.Success);
			Assert.True(formula.IsEmpty);
			Assert.IsType(errorType, parser.Errors[0]);
			// the engine's one-step parse throws that first error
			Assert.Throws(errorType, () => _analysis.CreateFormula(text));
		}

		[Theory]
		[InlineData("1 + True")]
		[InlineData("\"a\" And True")]
		[InlineData("If(\"x\", 1, 2)")]
		[InlineData("IfThenElse(1 > 2, Then(1), 2 > 1, Then(\"a\"), Else(3))")]     // the last pair's value
		public void TypeMismatchIsFoundByVerify(string text)
		{
			ICVFormula formula = _analysis.CreateFormula(text);
			ICVFormulaErrorCollector errors = _analysis.CreateErrorCollector();
			formula.Verify(errors);
			Assert.NotEmpty(errors.Errors);
		}

		// without a collector, as the formula preview verifies, the first error is thrown
		[Theory]
		[InlineData("1 + True")]
		[InlineData("1 - True")]
		[InlineData("1 / True")]
		[InlineData("1 ^ True")]
		public void TypeMismatchThrowsFromVerifyWithoutACollector(string text)
		{
			Assert.Throws<CVFormulaVerifyException>(() => _analysis.CreateFormula(text).Verify());
		}

		// A user input function asks once per update, so it may only be the whole formula or a
		// branch of the If that is; its default must be of the type it asks for.
		[Theory]
		[InlineData("UserInput(\"Homes?\", 3)", 0)]
		[InlineData("If(1 > 0, UserInput(\"Homes?\", 3), 2)", 0)]
		[InlineData("IfThenElse(1 > 0, Then(UserInput(\"Homes?\", 3)), Else(2))", 0)]
		[InlineData("1 + UserInput(\"Homes?\", 3)", 1)]
		[InlineData("1 + If(1 > 0, UserInput(\"Homes?\", 3), 2)", 1)]
		[InlineData("Concat(\"a\", UserInputS(\"Name?\", \"b\"))", 1)]
		[InlineData("UserInput(\"Homes?\", \"many\")", 1)]
		[InlineData("UserInput(\"Homes?\")", 0)]                   // the default is optional
		[InlineData("UserInputB(\"Sure?\")", 0)]
		[InlineData("UserInputS(\"Name?\")", 0)]
		[InlineData("If(1 > 0, UserInput(\"Homes?\", 3))", 0)]     // an If without else
		public void UserInputPlacementAndDefaultAreVerified(string text, int errorCount)
		{
			ICVFormula formula = _analysis.CreateFormula(text);
			ICVFormulaErrorCollector errors = _analysis.CreateErrorCollector();
			formula.Verify(errors);
			Assert.Equal(errorCount, errors.Errors.Count);
		}

		// an argument of any component type, as a value argument is, takes a plain value; one that
		// asks for a layer does not
		[Fact]
		public void APlainValueFitsAnArgumentOfAnyComponentType()
		{
			Assert.True(new CVArgumentInformation(ecv_FormulaReturnType.Number).IsValid(5.0));
			Assert.False(new CVArgumentInformation(ecv_ComponentType.Layer).IsValid(5.0));
		}

		[Fact]
		public void LookupOfAMissingElementIsAnError()
		{
			ICVFormula formula = _analysis.CreateFormula("[Assumption:Nope] * 2");
			Assert.Throws<CVFormulaElementNotFoundException>(() => formula.Verify());
			Assert.Throws<CVFormulaElementNotFoundException>(() => formula.Execute());
			Assert.Throws<CVFormulaInvalidLookupException>(() => _analysis.CreateFormula("[Bogus:Thing]").Verify());
		}
	}
}
