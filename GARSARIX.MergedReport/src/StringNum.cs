using System;

namespace GARSARIX.MergedReport
{
    /// <summary>
    /// A name that compares naturally: runs of digits compare as numbers and the rest as text
    /// without case, so "Pos 2" comes before "Pos 10".
    /// </summary>
    public class StringNum : IComparable<StringNum>
    {
        private readonly string text;

        public StringNum(string text)
        {
            this.text = text ?? string.Empty;
        }

        public int CompareTo(StringNum other)
        {
            string a = text, b = other.text;
            int i = 0, j = 0;
            while (i < a.Length && j < b.Length)
            {
                int result;
                if (char.IsDigit(a[i]) && char.IsDigit(b[j]))
                {
                    int startA = i, startB = j;
                    while (i < a.Length && char.IsDigit(a[i]))
                        i++;
                    while (j < b.Length && char.IsDigit(b[j]))
                        j++;
                    // Without leading zeros the longer number is the greater; numbers of the same
                    // length compare digit by digit.
                    string numberA = a.Substring(startA, i - startA).TrimStart('0');
                    string numberB = b.Substring(startB, j - startB).TrimStart('0');
                    result = numberA.Length != numberB.Length ? numberA.Length.CompareTo(numberB.Length) : string.CompareOrdinal(numberA, numberB);
                }
                else
                {
                    result = char.ToUpperInvariant(a[i]).CompareTo(char.ToUpperInvariant(b[j]));
                    i++;
                    j++;
                }
                if (result != 0)
                    return result;
            }
            return (a.Length - i).CompareTo(b.Length - j);
        }
    }
}
