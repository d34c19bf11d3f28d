/*
 * Exercises the text-manipulation activities in the assembly holding OISReplaceText by calling
 * each one by its display name through Host.Invoke, passing inputs as "Name=value" strings and
 * reading named outputs from the returned result. File-based tests write content to a temporary
 * file, run an activity on its path, then read the file back with carriage returns stripped so
 * comparisons hold whatever line endings the activity writes.
 */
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

        /// <summary>
        /// The name File hides System.IO.File inside this class, which is why file access elsewhere
        /// is fully qualified; returns the path of a new temporary file holding the given text.
        /// </summary>
        static string File(string text)
        {
            string path = Path.GetTempFileName();
            System.IO.File.WriteAllText(path, text);
            return path;
        }

        [Fact]
        public void ReplaceTextPlain()
        {
            Assert.Equal("hello there", Run("Replace Text", "Input Text=hello world", "Find Text=world", "Replace Text=there")["Result Text"]);
        }

        [Fact]
        public void ReplaceTextRegexTakesClassEscapes()
        {
            // With RegEx Replace on, \d+ matches each run of digits, so "a1" and "b22" each
            // collapse to a single '#'.
            Assert.Equal("a# b#", Run("Replace Text", "Input Text=a1 b22", @"Find Text=\d+", "Replace Text=#", "RegEx Replace=true")["Result Text"]);
        }

        [Fact]
        public void InFileReplaceTextRewritesTheFile()
        {
            string path = File("one 12\ntwo 3\n");
            // Here \d matches one digit at a time, so "12" becomes "##".
            Run("In File Replace Text", "Text File Name and Path=" + path, @"Find Text=\d", "Replace Text=#", "RegEx Replace=true");
            Assert.Equal("one ##\ntwo #\n", System.IO.File.ReadAllText(path).Replace("\r", ""));
            // "(" is an invalid pattern, so the run must throw, and the next assertion checks the
            // file still holds the earlier rewrite.
            Assert.ThrowsAny<System.Exception>(() => Run("In File Replace Text", "Text File Name and Path=" + path, "Find Text=(", "Replace Text=#", "RegEx Replace=true"));
            Assert.Equal("one ##\ntwo #\n", System.IO.File.ReadAllText(path).Replace("\r", ""));
        }

        [Fact]
        public void BlankLineSearchAndDestroyCountsRemovedLines()
        {
            string path = File("x\n\ny\n\n");
            // "x\n\ny\n\n" contains two empty lines, and both are counted and removed.
            Assert.Equal(2, Run("Blank Line Search and Destroy Text", "Text File Name and Path=" + path)["Number of Lines Deleted"]);
            Assert.Equal("x\ny\n", System.IO.File.ReadAllText(path).Replace("\r", ""));
        }

        [Fact]
        public void KeywordSearchAndDestroySkipsAGapBetweenSearchTexts()
        {
            string path = File("keep\nred apple\nkeep too\nblue sky\n");
            // Slot 2 is left out on purpose; lines matching slots 1 and 3 ("red apple", "blue
            // sky") must both still go.
            var result = Run("Keyword Search and Destroy Text", "Text File Name and Path=" + path,
                "Search Text 1 (case sensitive)=red", "Search Text 3 (case sensitive)=blue");
            Assert.Equal(2, result["Number of Lines Deleted"]);
            Assert.Equal("keep\nkeep too\n", System.IO.File.ReadAllText(path).Replace("\r", ""));
        }

        [Fact]
        public void KeywordRangeBeforeDropsUpToTheMatch()
        {
            string path = File("a\nMARK\nb\n");
            // Before is inclusive, so "a" and the "MARK" line are dropped, leaving only "b".
            Run("Keyword Range Search and Destroy Text", "Text File Name and Path=" + path,
                "Search Text (case sensitive)=MARK", "Delete (inclusive of search text)=Before");
            Assert.Equal("b\n", System.IO.File.ReadAllText(path).Replace("\r", ""));
        }

        [Fact]
        public void KeywordRangeAfterWithoutMatchKeepsTheFile()
        {
            string path = File("a\nb\n");
            // No line contains "none", so nothing is deleted and the file is unchanged.
            var result = Run("Keyword Range Search and Destroy Text", "Text File Name and Path=" + path,
                "Search Text (case sensitive)=none", "Delete (inclusive of search text)=After");
            Assert.Equal(0, result["Number of Lines Deleted"]);
            Assert.Equal("a\nb\n", System.IO.File.ReadAllText(path).Replace("\r", ""));
        }

        [Fact]
        public void CountCharacterOccurrence()
        {
            Assert.Equal(2, Run("Count Character Occurrence Text", "Text to Parse=a,b,c", "Character Desired=,")["Total Occurrence Count"]);
        }

        [Fact]
        public void FindCharacterOccurrenceSplitsAtTheNthCharacter()
        {
            // The second comma in "a,b,c" is at zero-based index 3, reported as 4, and Results
            // shows that comma replaced by ';'.
            var result = Run("Find Character Occurrence Text", "Text to Parse=a,b,c", "Character Desired=,", "Occurrence of Desired Character (1-10)=2");
            Assert.Equal("a,b;c", result["Results"]);
            Assert.Equal(4, result["Position of Desired Character"]);
        }

        [Fact]
        public void FindCharacterOccurrencePastTheCountFindsNothing()
        {
            // "a,b,c" has only two commas, so asking for the third gives an empty Results.
            var result = Run("Find Character Occurrence Text", "Text to Parse=a,b,c", "Character Desired=,", "Occurrence of Desired Character (1-10)=3");
            Assert.Equal("", result["Results"]);
        }

        [Fact]
        public void PassthroughText()
        {
            Assert.Equal("as is", Run("Passthrough Text", "Text to Pass or Manipulate=as is")["Text Passed Through"]);
        }
    }
}
