/*
 * Gives a StringBuilder the search and trim helpers used on strings. Each trim counts the run of
 * characters to drop, removes it with one Remove call and returns the same builder, so calls can
 * be chained.
 */
using System;
using System.Text;

namespace CalreVo.Kernel
{
    /// <summary>The string helpers of SqlTools for a StringBuilder; the trims change the builder in place.</summary>
    public static class StringBuilderExtension
    {
        public static int VswIndexOf(StringBuilder p_Builder, string p_Value, int p_Start, bool p_IgnoreCase)
        {
            // The whole builder is copied to a string on each call, and p_Start must lie within
            // 0..Length.
            return p_Builder.ToString().IndexOf(p_Value, p_Start, p_IgnoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal);
        }

        public static StringBuilder VswTrimStart(StringBuilder p_Builder)
        {
            int n = 0;
            while (n < p_Builder.Length && char.IsWhiteSpace(p_Builder[n])) n++;
            return p_Builder.Remove(0, n);
        }

        public static StringBuilder VswTrimStart(StringBuilder p_Builder, char p_Char)
        {
            int n = 0;
            while (n < p_Builder.Length && p_Builder[n] == p_Char) n++;
            return p_Builder.Remove(0, n);
        }

        public static StringBuilder VswTrimEnd(StringBuilder p_Builder)
        {
            int n = p_Builder.Length;
            while (n > 0 && char.IsWhiteSpace(p_Builder[n - 1])) n--;
            // For example, "ab  " has length 4, n stops at 2, and Remove(2, 2) leaves "ab". A
            // builder that is empty or holds only whitespace ends with n at 0 and is cleared.
            return p_Builder.Remove(n, p_Builder.Length - n);
        }

        public static StringBuilder VswTrimEnd(StringBuilder p_Builder, char p_Char)
        {
            int n = p_Builder.Length;
            while (n > 0 && p_Builder[n - 1] == p_Char) n--;
            return p_Builder.Remove(n, p_Builder.Length - n);
        }
    }
}
