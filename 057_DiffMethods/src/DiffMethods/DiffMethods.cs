using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;

namespace DiffMethods
{
    /// <summary>
    /// Names of the diff operations as the compare methods match them (by name, against Operation).
    /// </summary>
    public enum enDiffTypes
    {
        DELETE,
        INSERT,
        EQUAL
    }

    /// <summary>
    /// One difference: a piece of text and what was done with it.
    /// </summary>
    public class Diff
    {
        public Operation operation;
        public string text;

        public Diff(Operation operation, string text)
        {
            this.operation = operation;
            this.text = text;
        }
    }

    /// <summary>
    /// The diff engine of the text compare: the diff algorithm of the DiffMatchPatch package,
    /// with diffs by whole lines and by whole words.
    /// </summary>
    public class diff_match_patch : DiffMatchPatch.diff_match_patch
    {
        public new List<Diff> diff_main(string text1, string text2, bool checklines)
        {
            return ToDiffs(base.diff_main(text1, text2, checklines));
        }

        /// <summary>
        /// Diffs two texts by whole lines.
        /// </summary>
        public List<Diff> diff_lineMode(string text1, string text2)
        {
            object[] a = diff_linesToChars(text1, text2);
            List<DiffMatchPatch.Diff> diffs = base.diff_main((string)a[0], (string)a[1], false);
            diff_charsToLines(diffs, (List<string>)a[2]);
            return ToDiffs(diffs);
        }

        /// <summary>
        /// Diffs two texts by whole words; a run of white space counts as one word.
        /// </summary>
        public List<Diff> diff_wordMode(string text1, string text2)
        {
            List<string> wordArray = new List<string> { string.Empty };
            Dictionary<string, int> wordHash = new Dictionary<string, int>();
            string chars1 = WordsToChars(text1, wordArray, wordHash);
            string chars2 = WordsToChars(text2, wordArray, wordHash);
            List<DiffMatchPatch.Diff> diffs = base.diff_main(chars1, chars2, false);
            diff_charsToLines(diffs, wordArray);
            return ToDiffs(diffs);
        }

        private static string WordsToChars(string text, List<string> wordArray, Dictionary<string, int> wordHash)
        {
            StringBuilder chars = new StringBuilder();
            foreach (Match word in Regex.Matches(text, @"\s+|\S+"))
            {
                int index;
                if (!wordHash.TryGetValue(word.Value, out index))
                {
                    wordArray.Add(word.Value);
                    index = wordArray.Count - 1;
                    wordHash.Add(word.Value, index);
                }
                chars.Append((char)index);
            }
            return chars.ToString();
        }

        private static List<Diff> ToDiffs(List<DiffMatchPatch.Diff> diffs)
        {
            return diffs.ConvertAll(d => new Diff((Operation)d.operation, d.text));
        }
    }
}
