using System;
using evrilix.Reporting;
using Xunit;

namespace Reporting.Tests
{
    /// <summary>LlCore's options and expressions as a caller uses them (engine stand-in).</summary>
    public class LlCoreGroupsTests
    {
        [Fact]
        public void Options_AreKeptPerJob()
        {
            using (var ll = new ListLabel())
            using (var other = new ListLabel())
            {
                ll.Core.LlSetOption(LlOption.AddVarsToFields, 1);
                ll.Core.LlSetOptionString(LlOptionString.List_PrinterSettingsFileExtension, "lsp");
                Assert.Equal(1, (int)ll.Core.LlGetOption(LlOption.AddVarsToFields));
                Assert.Equal("lsp", ll.Core.LlGetOptionString(LlOptionString.List_PrinterSettingsFileExtension));
                Assert.Equal(0, (int)other.Core.LlGetOption(LlOption.AddVarsToFields));
            }
        }

        [Fact]
        public void Expressions_EvaluateFieldsAndVariables()
        {
            using (var ll = new ListLabel())
            {
                ll.Fields.Add("Fahrt.km", 120);
                ll.Variables.Add("Fahrer", "Meier");
                IntPtr sum = ll.Core.LlExprParse("(Fahrt.km - 20) * 2 + 1", true);
                Assert.Equal("201", ll.Core.LlExprEvaluate(sum));
                Assert.Equal(LlExprType.Double, ll.Core.LlExprType(sum));
                ll.Core.LlExprFree(sum);
                IntPtr text = ll.Core.LlExprParse("\"Fahrer: \" + Fahrer", false);
                Assert.Equal("Fahrer: Meier", ll.Core.LlExprEvaluate(text));
                Assert.False(ll.Core.LlExprIsConstant(text));
                Assert.Equal(new[] { "Fahrt.km" }, ll.Core.LlExprGetUsedVars("Fahrt.km * 2", true));

                Assert.Equal(IntPtr.Zero, ll.Core.LlExprParse("Fahrt.Ziel", true));
                Assert.Contains("Fahrt.Ziel", ll.Core.LlExprError());
            }
        }
    }
}
