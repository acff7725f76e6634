/*
 * Tests that ByData and clsBirthYear load and parse a birth-year page, with PageServer answering
 * their web request locally. Each test builds a PageServer before touching the parser, so the
 * proxy is already in place when the request goes out. The parsing test calls clsBirthYear
 * directly and checks the raw dictionary, while the other two wait for ByData's load event.
 */
using System;
using System.Threading.Tasks;
using Xunit;

namespace BirthYear.Tests
{
    /// <summary>
    /// One class, so the tests run one after another: each sets the process-wide default proxy.
    /// </summary>
    public class ByDataTests
    {
        private static async Task<bool> Initialize(ByData Data)
        {
            // Continuations run asynchronously, so the awaiting test does not resume on the thread
            // that raises the event.
            var loaded = new TaskCompletionSource<bool>(TaskCreationOptions.RunContinuationsAsynchronously);
            Data.BirthYearListLoaded += Success => loaded.SetResult(Success);
            Data.Initialize();
            // If the event is never raised, WaitAsync throws a TimeoutException after 30 seconds,
            // so the test fails instead of hanging.
            return await loaded.Task.WaitAsync(TimeSpan.FromSeconds(30));
        }

        [Fact]
        public async Task LoadsTheListAndFindsLowerCasedNames()
        {
            using var server = new PageServer(string.Join("\n",
                "<html><body>",
                "Ann Smith (1950)<br>",
                "<a href=\"http://a.example/ann\">Ann</a><br>",
                "<br>",
                "Bob Jones (1960)<br>",
                "<a href=\"http://b.example/bob\">Bob</a><br>",
                "<a href=\"http://c.example/bob\">Bob</a><br>",
                "</body></html>"));
            var data = new ByData();

            Assert.True(await Initialize(data));

            // The lookup uses the lower-cased key, and the entry keeps the name as written on the
            // page.
            clsByEntry entry = data.GetBirthYears("bob jones");
            Assert.Equal("Bob Jones", entry.Name);
            Assert.Equal(new[] { "1960" }, entry.BirthYears);
            // Both links after a name line are kept on one entry, in page order.
            Assert.Equal(new[] { "http://b.example/bob", "http://c.example/bob" }, entry.URL);
            // A name that is not on the page gives null rather than throwing.
            Assert.Null(data.GetBirthYears("carl white"));
        }

        [Fact]
        public void ParsesThePageByItsRules()
        {
            using var server = new PageServer(string.Join("\n",
                "<html><body>",
                "<p>Birth years (updated)</p>",
                "Anna Maria Smith (1950)<br>",
                "Anna Smith (1951)?<br>",
                "<a href=\"http://a.example/?p=1&amp;q=2\">Anna</a><br>",
                "<a href=\"http://b.example/\" title=\"x\">Anna</a><br>",
                "<br>",
                "ANNA SMITH (1970)<br>",
                "<a href=\"http://c.example/\">Anna</a><br>",
                "</body></html>"));

            var list = clsBirthYear.GetBirthyearList();

            // The header is skipped, the two name lines make one entry under the last name, and
            // the later entry with the same name is dropped.
            Assert.Equal(new[] { "anna smith" }, list.Keys);
            // The list is keyed by the lower-cased last name line, so "ANNA SMITH" collides with
            // "Anna Smith".
            clsByEntry entry = list["anna smith"];
            Assert.Equal("Anna Smith", entry.Name);
            // A "?" after the parentheses is expected to be kept, separated from the year by a
            // space.
            Assert.Equal(new[] { "1950", "1951 ?" }, entry.BirthYears);
            // The entity in the first href is expected decoded. The second link has an extra
            // attribute and is expected to give an empty URL.
            Assert.Equal(new[] { "http://a.example/?p=1&q=2", "" }, entry.URL);
        }

        [Fact]
        public async Task ReportsFailureWhenThePageIsMissing()
        {
            // Only the status line differs here, and a 404 must make the load event report false.
            using var server = new PageServer("Not here", "404 Not Found");

            Assert.False(await Initialize(new ByData()));
        }
    }
}
