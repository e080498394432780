// Stand-in for Word's Selection, Find and Replacement automation objects (Microsoft.Office.Interop.Word), which
// cannot be had here. Find and replace work on the text of the .docx's main story through NPOI: a match may run
// across runs of different formatting inside one paragraph; the replacement takes the format of the match's
// first character, as in Word.
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Text;
using NPOI.OpenXmlFormats.Wordprocessing;
using NPOI.XWPF.UserModel;

namespace Microsoft.Office.Interop.Word
{
    public class Selection
    {
        private readonly Document _doc;
        private readonly Find _find;

        // The selection runs from (StartPara, StartOffset) to (EndPara, EndOffset) in the main story's paragraphs.
        internal int StartPara, StartOffset, EndPara, EndOffset;

        internal Selection(Document doc)
        {
            _doc = doc;
            _find = new Find(this);
        }

        internal Document Document { get { return _doc; } }

        public Find Find { get { return _find; } }

        /// <summary>Moves the insertion point to the start of the story (only the main story is served).</summary>
        public int HomeKey(object Unit = null, object Extend = null)
        {
            StartPara = StartOffset = EndPara = EndOffset = 0;
            return 0;
        }

        // The text pieces (w:t elements) of a paragraph in order; their values joined are the paragraph's text.
        internal static List<CT_Text> Pieces(XWPFParagraph p)
        {
            var list = new List<CT_Text>();
            foreach (XWPFRun run in p.Runs)
                list.AddRange(run.GetCTR().GetTList());
            return list;
        }

        internal static string TextOf(XWPFParagraph p)
        {
            var sb = new StringBuilder();
            foreach (CT_Text t in Pieces(p))
                sb.Append(t.Value);
            return sb.ToString();
        }

        /// <summary>Replaces length characters at start of a paragraph's text, keeping every other piece as it is.</summary>
        internal static void ReplaceIn(XWPFParagraph p, int start, int length, string replacement)
        {
            int pos = 0;
            bool placed = false;
            int end = start + length;
            foreach (CT_Text t in Pieces(p))
            {
                string v = t.Value ?? "";
                int pStart = pos, pEnd = pos + v.Length;
                pos = pEnd;
                if (pEnd <= start) continue;
                if (pStart >= end && placed) break;
                int cutFrom = Math.Max(start, pStart) - pStart;
                int cutTo = Math.Min(end, pEnd) - pStart;
                string nv = v.Substring(0, cutFrom) + (placed ? "" : replacement) + v.Substring(cutTo);
                placed = true;
                t.Value = nv;
                if (nv.Length > 0 && (char.IsWhiteSpace(nv[0]) || char.IsWhiteSpace(nv[nv.Length - 1])))
                    t.space = "preserve";
            }
        }
    }

    public class Replacement
    {
        public string Text { get; set; }

        public void ClearFormatting()
        {
        }
    }

    public class Find
    {
        private readonly Selection _sel;
        private readonly Replacement _replacement = new Replacement();

        internal Find(Selection sel)
        {
            _sel = sel;
            Forward = true;
            Wrap = WdFindWrap.wdFindStop;
            MatchByte = true;
        }

        public string Text { get; set; }
        public Replacement Replacement { get { return _replacement; } }
        public bool Forward { get; set; }
        public WdFindWrap Wrap { get; set; }
        public bool Format { get; set; }
        public bool MatchCase { get; set; }
        public bool MatchWholeWord { get; set; }
        /// <summary>Full- and half-width forms are always told apart (Word's MatchByte True).</summary>
        public bool MatchByte { get; set; }
        /// <summary>Only plain text is searched; wildcards, sounds-like and word forms are not served.</summary>
        public bool MatchWildcards { get; set; }
        public bool MatchSoundsLike { get; set; }
        public bool MatchAllWordForms { get; set; }

        /// <summary>Formatting is not searched; kept for the callers.</summary>
        public void ClearFormatting()
        {
        }

        private static bool Given(object o)
        {
            return o != null && !(o is Missing);
        }

        /// <summary>
        /// Runs the find forward from the selection. Arguments given here replace the matching properties, as in
        /// Word. Replace: wdReplaceAll replaces every match (the whole story when Wrap is wdFindContinue, else from
        /// the selection on); wdReplaceOne replaces the next match and selects the new text; without Replace the
        /// next match is selected. Returns whether a match was found.
        /// </summary>
        public bool Execute(object FindText = null, object MatchCase = null, object MatchWholeWord = null,
            object MatchWildcards = null, object MatchSoundsLike = null, object MatchAllWordForms = null,
            object Forward = null, object Wrap = null, object Format = null, object ReplaceWith = null,
            object Replace = null, object MatchKashida = null, object MatchDiacritics = null,
            object MatchAlefHamza = null, object MatchControl = null)
        {
            if (Given(FindText)) Text = Convert.ToString(FindText);
            if (Given(MatchCase)) this.MatchCase = Convert.ToBoolean(MatchCase);
            if (Given(MatchWholeWord)) this.MatchWholeWord = Convert.ToBoolean(MatchWholeWord);
            if (Given(Forward)) this.Forward = Convert.ToBoolean(Forward);
            if (Given(Wrap)) this.Wrap = (WdFindWrap)Convert.ToInt32(Wrap);
            if (Given(ReplaceWith)) _replacement.Text = Convert.ToString(ReplaceWith);
            WdReplace mode = Given(Replace) ? (WdReplace)Convert.ToInt32(Replace) : WdReplace.wdReplaceNone;

            string pattern = Text ?? "";
            if (pattern.Length == 0) return false;
            string replacement = _replacement.Text ?? "";
            List<XWPFParagraph> story = _sel.Document.MainStory();

            if (mode == WdReplace.wdReplaceAll)
            {
                bool any = false;
                int firstPara = this.Wrap == WdFindWrap.wdFindContinue ? 0 : _sel.StartPara;
                for (int p = firstPara; p < story.Count; p++)
                {
                    int from = p == _sel.StartPara && this.Wrap != WdFindWrap.wdFindContinue ? _sel.StartOffset : 0;
                    while (true)
                    {
                        int at = Match(Selection.TextOf(story[p]), pattern, from);
                        if (at < 0) break;
                        Selection.ReplaceIn(story[p], at, pattern.Length, replacement);
                        any = true;
                        from = at + replacement.Length;
                    }
                }
                return any;
            }

            // The next match after the selection, then (wdFindContinue) from the story's start.
            int foundPara = -1, foundAt = -1;
            for (int p = _sel.EndPara; p < story.Count && foundPara < 0; p++)
            {
                int at = Match(Selection.TextOf(story[p]), pattern, p == _sel.EndPara ? _sel.EndOffset : 0);
                if (at >= 0)
                {
                    foundPara = p;
                    foundAt = at;
                }
            }
            if (foundPara < 0 && this.Wrap == WdFindWrap.wdFindContinue)
            {
                for (int p = 0; p <= _sel.EndPara && p < story.Count && foundPara < 0; p++)
                {
                    int at = Match(Selection.TextOf(story[p]), pattern, 0);
                    if (at >= 0)
                    {
                        foundPara = p;
                        foundAt = at;
                    }
                }
            }
            if (foundPara < 0) return false;

            int length = pattern.Length;
            if (mode == WdReplace.wdReplaceOne)
            {
                Selection.ReplaceIn(story[foundPara], foundAt, pattern.Length, replacement);
                length = replacement.Length;
            }
            _sel.StartPara = _sel.EndPara = foundPara;
            _sel.StartOffset = foundAt;
            _sel.EndOffset = foundAt + length;
            return true;
        }

        /// <summary>
        /// The first match at or after from, or -1. Case is ignored unless MatchCase. MatchWholeWord counts only for a
        /// search text of letters and digits (Word turns the option off for other text) and then needs a non-letter
        /// or the paragraph's edge on both sides.
        /// </summary>
        private int Match(string text, string pattern, int from)
        {
            StringComparison cmp = MatchCase ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            bool whole = MatchWholeWord && IsWord(pattern);
            while (from <= text.Length - pattern.Length)
            {
                int at = text.IndexOf(pattern, from, cmp);
                if (at < 0) return -1;
                if (!whole) return at;
                bool before = at == 0 || !char.IsLetterOrDigit(text[at - 1]);
                int after = at + pattern.Length;
                if (before && (after >= text.Length || !char.IsLetterOrDigit(text[after]))) return at;
                from = at + 1;
            }
            return -1;
        }

        private static bool IsWord(string s)
        {
            foreach (char c in s)
                if (!char.IsLetterOrDigit(c) && c != '_') return false;
            return true;
        }
    }
}
