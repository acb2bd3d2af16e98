/*
 * Tests shared helpers: culture-aware conversion of number strings, which exceptions SafeCall
 * retries, and the check that arguments carry communication ids. The culture test switches the
 * thread to de-DE, where the comma is the decimal separator and the dot groups thousands, and
 * restores the saved culture in finally so later tests on the thread are unaffected.
 */
using System;
using System.Globalization;
using System.Runtime.Remoting;
using System.Threading;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Utils;
using HMI.Runtime.Utils;
using HMI.Runtime.Utils.Services.Communication;
using Xunit;

namespace HmiCore.Tests
{
    public class HmiTests
    {
        [Fact]
        public void StringToNumberConverter_ConvertsBetweenCultures()
        {
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                var converter = new StringToNumberConverter();

                // "1.234,5" swaps to the invariant "1,234.5" and back. "1.234" is taken as a
                // grouped thousand, not a decimal, and non-numeric text comes back unchanged.
                Assert.Equal("1,234.5", converter.CurrentCultureNumberToInvariantNumber("1.234,5"));
                Assert.Equal("1.234,5", converter.InvariantNumberToCurrentCultureNumber("1,234.5"));
                Assert.Equal("1,234", converter.CurrentCultureNumberToInvariantNumber("1.234"));
                Assert.Equal("1.234", converter.InvariantNumberToCurrentCultureNumber("1,234"));
                Assert.Equal("abc", converter.CurrentCultureNumberToInvariantNumber("abc"));
                // The double parser reads "1,5" as 1.5, but the int parser returns 0 for it.
                // Truncating -3.14159 to 2 places gives -3.14, not -3.15.
                Assert.Equal(1.5, converter.StringToDoubleIgnoreCulture("1,5"));
                Assert.Equal(0, converter.StringToIntIgnoreCulture("1,5"));
                Assert.Equal(-3.14, converter.StringToTruncateDoubleIgnoreCulture("-3.14159", 2));
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        [Fact]
        public void SafeCall_RetriesOnlyTransientFailures()
        {
            int calls = 0;
            // A RemotingException is retried until 10 calls have been made, and then the result is
            // false.
            Assert.False(SafeCall.Execute(() => { calls++; throw new RemotingException(); }));
            Assert.Equal(10, calls);

            calls = 0;
            // An InvalidCastException is also retried, so the third call succeeds and the result
            // is true.
            Assert.True(SafeCall.Execute(() => { if (++calls < 3) throw new InvalidCastException(); }));
            Assert.Equal(3, calls);

            calls = 0;
            // An InvalidOperationException is not retried: one call is made and the default 0 is
            // returned.
            Assert.Equal(0, SafeCall.GetValue<int>(() => { calls++; throw new InvalidOperationException(); }));
            Assert.Equal(1, calls);

            string set = null;
            Assert.True(SafeCall.SetValue(v => set = v, "x"));
            Assert.Equal("x", set);
        }

        [Fact]
        public void CommunicationArgsChecker_RequiresCommunicationIds()
        {
            // The second ValueArgument parameter is the communication id. A single empty id makes
            // the whole list fail, an empty list fails, and null throws.
            Assert.True(CommunicationArgsChecker.ValidateArguments(new IArgument[] { new ValueArgument("1", "a", "0") }));
            Assert.False(CommunicationArgsChecker.ValidateArguments(new IArgument[] { new ValueArgument("1", "a", "0"), new ValueArgument("2", "", "0") }));
            Assert.False(CommunicationArgsChecker.ValidateArguments(new IArgument[0]));
            Assert.Throws<ArgumentNullException>(() => CommunicationArgsChecker.ValidateArguments(null));
        }
    }
}
