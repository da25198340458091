/*
 * Builds filter expressions as text by joining conditions with OR and AND and wrapping compound
 * ones in parentheses. It also builds LIKE searches over several fields and formats values as
 * literals. Most operations have two forms that follow the same rules: a string form that takes a
 * ref or returns a new string, and a StringBuilder form that edits the builder in place. The LIKE
 * helpers and addCheckedFilter all go through addOperateur, which relies on
 * addParenthesesIfContainsOrAnd and isWrapped so that a joined condition keeps its grouping.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using CalreVo.Kernel;
using System.Text;

namespace CalreVo.Kernel
{
	public class SqlTools
	{

		/// <summary>
		/// Wraps only when " OR " or " AND " appears, in any case, after the first character. For
		/// example, "a = 1 OR b = 2" becomes "(a = 1 OR b = 2)", while "a = 1" is left unchanged.
		/// </summary>
		public static void addParenthesesIfContainsOrAnd(ref string p_chaine1)
		{
			if (p_chaine1.IndexOf(" OR ", StringComparison.OrdinalIgnoreCase) > 0 || p_chaine1.IndexOf(" AND ", StringComparison.OrdinalIgnoreCase) > 0)
			{
				addParentheses(ref p_chaine1);
			}
		}

		public static void addParenthesesIfContainsOrAnd(StringBuilder p_chaine1)
		{
			if (StringBuilderExtension.VswIndexOf(p_chaine1, " OR ", 0, true) > 0 || StringBuilderExtension.VswIndexOf(p_chaine1, " AND ", 0, true) > 0)
			{
				addParentheses(p_chaine1);
			}
		}

		public static void addParentheses(ref string p_chaine1)
		{
			// After trimming whitespace, the condition counts as wrapped only when its first opening
			// parenthesis closes at its last character, so an already-wrapped condition is not wrapped twice.
			if (isWrapped(p_chaine1))
			{
				return;
			}
			p_chaine1 = "(" + p_chaine1 + ")";
		}

		/// <summary>
		/// For "(a) OR (b)" the depth drops to 0 at the third character, before the end, so the
		/// result is false. For "((a) OR (b))" the depth reaches 0 only at the last character, so
		/// it counts as wrapped.
		/// </summary>
		private static bool isWrapped(string p_chaine1)
		{
			string t = p_chaine1.Trim();
			if (!t.StartsWith("(") || !t.EndsWith(")"))
			{
				return false;
			}
			int depth = 0;
			for (int i = 0; i < t.Length; i++)
			{
				if (t[i] == '(')
				{
					depth++;
				}
				else if (t[i] == ')')
				{
					depth--;
					if (depth == 0 && i < t.Length - 1)
					{
						return false;
					}
				}
			}
			return depth == 0;
		}

		public static string addParenthesesStr(string p_chaine1)
		{
			if (isWrapped(p_chaine1))
			{
				return p_chaine1;
			}
			return "(" + p_chaine1 + ")";
		}

		public static void addParentheses(StringBuilder p_chaine1)
		{
			// An empty builder stays empty and does not become "()".
			if (p_chaine1.Length == 0 || StringBuilderExtension.VswTrimStart(p_chaine1)[0] == '(' && isWrapped(StringBuilderExtension.VswTrimEnd(p_chaine1).ToString()))
			{
				return;
			}
			p_chaine1.Insert(0, "(");
			p_chaine1.Append(")");
		}

		public static void addOr(StringBuilder p_chaine1, string p_chaine2)
		{
			addOperateur("OR", p_chaine1, p_chaine2);
		}

		public static void addOr(ref string p_chaine1, string p_chaine2)
		{
			p_chaine1 = addOperateur("OR", p_chaine1, p_chaine2);
		}

		public static string addOrStr(string p_chaine1, string p_chaine2)
		{
			return addOperateur("OR", p_chaine1, p_chaine2);
		}

		public static void addAnd(StringBuilder p_chaine1, string p_chaine2)
		{
			addOperateur("AND", p_chaine1, p_chaine2);
		}

		public static void addAnd(ref string p_chaine1, string p_chaine2)
		{
			p_chaine1 = addOperateur("AND", p_chaine1, p_chaine2);
		}

		public static string addAndStr(string p_chaine1, string p_chaine2)
		{
			return addOperateur("AND", p_chaine1, p_chaine2);
		}

		/// <summary>
		/// Follows the same rules as the string overload below but appends to the builder; when
		/// both sides are empty, the builder is left as it is.
		/// </summary>
		public static void addOperateur(string p_operateur, StringBuilder p_chaine1, string p_chaine2)
		{
			if (p_chaine1.Length > 0)
			{
				if (p_chaine2.Length <= 0)
				{
					return;
				}
				if (p_chaine2.TrimStart().ToUpper().StartsWith(p_operateur.ToUpper() + " "))
				{
					p_chaine1.Append(" ");
					p_chaine1.Append(p_chaine2);
					return;
				}
				addParenthesesIfContainsOrAnd(ref p_chaine2);
				p_chaine1.Append(" ");
				p_chaine1.Append(p_operateur);
				p_chaine1.Append(" ");
				p_chaine1.Append(p_chaine2);
			}
			else if (p_chaine2.Length > 0)
			{
				addParenthesesIfContainsOrAnd(ref p_chaine2);
				p_chaine1.Append(p_chaine2);
			}
		}

		/// <summary>
		/// If one side is empty, the other is returned, with the right side wrapped when it is
		/// compound. A right side that already starts with the operator word and a space is joined
		/// with only a space. Otherwise only the right side is wrapped: AND of "a = 1" and "b = 2
		/// OR c = 3" gives "a = 1 AND (b = 2 OR c = 3)".
		/// </summary>
		public static string addOperateur(string p_operateur, string p_chaine1, string p_chaine2)
		{
			if (p_chaine1.Length > 0)
			{
				if (p_chaine2.Length <= 0)
				{
					return p_chaine1;
				}
				if (p_chaine2.TrimStart().ToUpper().StartsWith(p_operateur.ToUpper() + " "))
				{
					return p_chaine1 + " " + p_chaine2;
				}
				addParenthesesIfContainsOrAnd(ref p_chaine2);
				return p_chaine1 + " " + p_operateur + " " + p_chaine2;
			}
			if (p_chaine2.Length > 0)
			{
				addParenthesesIfContainsOrAnd(ref p_chaine2);
				return p_chaine2;
			}
			return string.Empty;
		}

		/// <summary>
		/// Each search term is ORed onto the same filter in turn, so a row matching any term in any
		/// field passes.
		/// </summary>
		public static void addLikeStartFilter(ref string p_filtre, string[] p_chaine_recherche, params string[] p_champ)
		{
			int l_Dernier = p_chaine_recherche.GetUpperBound(0);
			for (int i = 0; i <= l_Dernier; i++)
			{
				addLikeStartFilter(ref p_filtre, p_chaine_recherche[i], p_champ);
			}
		}

		public static void addLikeStartFilter(StringBuilder p_filtre, string[] p_chaine_recherche, params string[] p_champ)
		{
			int l_Dernier = p_chaine_recherche.GetUpperBound(0);
			for (int i = 0; i <= l_Dernier; i++)
			{
				addLikeStartFilter(p_filtre, p_chaine_recherche[i], p_champ);
			}
		}

		/// <summary>
		/// A blank term leaves the filter unchanged. For each field, two ORed tests are added: the
		/// value starts with the term, or a word inside the value does. For example, term "ab" on
		/// an empty filter with field Name gives "(Name LIKE 'ab*' OR Name LIKE '* ab*')".
		/// </summary>
		public static void addLikeStartFilter(ref string p_filtre, string p_chaine_recherche, params string[] p_champ)
		{
			if (p_chaine_recherche.Trim().Length == 0)
			{
				return;
			}
			// Doubling apostrophes keeps a term such as it's inside its quoted literal.
			p_chaine_recherche = p_chaine_recherche.Replace("'", "''");
			// Strips every leading '(' and trailing ')' so the new tests join the earlier ones at
			// one level before the whole filter is wrapped again.
			p_filtre = p_filtre.TrimStart('(').TrimEnd(')');
			string l_Debut = " LIKE '" + p_chaine_recherche + "*'";
			string l_DebutMot = " LIKE '* " + p_chaine_recherche + "*'";
			int l_Dernier = p_champ.GetUpperBound(0);
			for (int i = 0; i <= l_Dernier; i++)
			{
				addOr(ref p_filtre, p_champ[i] + l_Debut);
				addOr(ref p_filtre, p_champ[i] + l_DebutMot);
			}
			addParentheses(ref p_filtre);
		}

		public static void addLikeStartFilter(StringBuilder p_filtre, string p_chaine_recherche, params string[] p_champ)
		{
			if (p_chaine_recherche.Trim().Length == 0)
			{
				return;
			}
			p_chaine_recherche = p_chaine_recherche.Replace("'", "''");
			StringBuilderExtension.VswTrimEnd(StringBuilderExtension.VswTrimStart(p_filtre, '('), ')');
			string l_Debut = " LIKE '" + p_chaine_recherche + "*'";
			string l_DebutMot = " LIKE '* " + p_chaine_recherche + "*'";
			int l_Dernier = p_champ.GetUpperBound(0);
			for (int i = 0; i <= l_Dernier; i++)
			{
				addOr(p_filtre, p_champ[i] + l_Debut);
				addOr(p_filtre, p_champ[i] + l_DebutMot);
			}
			addParentheses(p_filtre);
		}

		public static void addLikeMidFilter(ref string p_filtre, string[] p_chaine_recherche, params string[] p_champ)
		{
			int l_Dernier = p_chaine_recherche.GetUpperBound(0);
			for (int i = 0; i <= l_Dernier; i++)
			{
				addLikeMidFilter(ref p_filtre, p_chaine_recherche[i], p_champ);
			}
		}

		/// <summary>
		/// Works like the prefix search but adds one test per field that matches the term anywhere,
		/// e.g. "Name LIKE '*ab*'".
		/// </summary>
		public static void addLikeMidFilter(ref string p_filtre, string p_chaine_recherche, params string[] p_champ)
		{
			if (p_chaine_recherche.Trim().Length == 0)
			{
				return;
			}
			p_filtre = p_filtre.TrimStart('(').TrimEnd(')');
			string l_Milieu = " LIKE '*" + p_chaine_recherche.Replace("'", "''") + "*'";
			checked
			{
				int l_Dernier = p_champ.GetUpperBound(0);
				for (int i = 0; i <= l_Dernier; i++)
				{
					addOr(ref p_filtre, p_champ[i] + l_Milieu);
				}
				addParentheses(ref p_filtre);
			}
		}

		public static void addLikeMidFilter(StringBuilder p_filtre, string p_chaine_recherche, params string[] p_champ)
		{
			if (p_chaine_recherche.Trim().Length == 0)
			{
				return;
			}
			StringBuilderExtension.VswTrimEnd(StringBuilderExtension.VswTrimStart(p_filtre, '('), ')');
			string l_Milieu = " LIKE '*" + p_chaine_recherche.Replace("'", "''") + "*'";
			checked
			{
				int l_Dernier = p_champ.GetUpperBound(0);
				for (int i = 0; i <= l_Dernier; i++)
				{
					addOr(p_filtre, p_champ[i] + l_Milieu);
				}
				addParentheses(p_filtre);
			}
		}

		/// <summary>
		/// Sends each choice to one of two filters: a checked value is ORed into the first as an
		/// equality, and an unchecked value is ANDed into the second as an inequality. For example,
		/// checked 3 and 5 give "Id = 3 OR Id = 5", and unchecked ones give "Id &lt;&gt; 3 AND Id
		/// &lt;&gt; 5".
		/// </summary>
		public static void addCheckedFilter(StringBuilder p_filtre_checked, StringBuilder p_filtre_unchecked, bool p_combo_checked, string p_champ, int p_valeur_champ)
		{
			if (p_combo_checked)
			{
				addOr(p_filtre_checked, p_champ + " = " + Conversions.ToString(p_valeur_champ));
			}
			else addAnd(p_filtre_unchecked, p_champ + " <> " + Conversions.ToString(p_valeur_champ));
		}

		public static void addCheckedFilter(ref string p_filtre_checked, ref string p_filtre_unchecked, bool p_combo_checked, string p_champ, int p_valeur_champ)
		{
			if (p_combo_checked)
			{
				addOr(ref p_filtre_checked, p_champ + " = " + Conversions.ToString(p_valeur_champ));
			}
			else addAnd(ref p_filtre_unchecked, p_champ + " <> " + Conversions.ToString(p_valeur_champ));
		}

		public static void addCheckedFilter(ref string p_filtre_checked, ref string p_filtre_unchecked, bool p_combo_checked, string p_champ, string p_valeur_champ)
		{
			// A null value is treated as empty, and apostrophes are doubled before the value is
			// quoted.
			string valeur = (p_valeur_champ ?? string.Empty).Replace("'", "''");
			if (p_combo_checked)
			{
				addOr(ref p_filtre_checked, p_champ + " = '" + valeur + "'");
			}
			else addAnd(ref p_filtre_unchecked, p_champ + " <> '" + valeur + "'");
		}

		public static void addCheckedFilter(StringBuilder p_filtre_checked, StringBuilder p_filtre_unchecked, bool p_combo_checked, string p_champ, string p_valeur_champ)
		{
			string valeur = (p_valeur_champ ?? string.Empty).Replace("'", "''");
			if (p_combo_checked)
			{
				addOr(p_filtre_checked, p_champ + " = '" + valeur + "'");
			}
			else addAnd(p_filtre_unchecked, p_champ + " <> '" + valeur + "'");
		}

		/// <summary>
		/// Doubles each apostrophe and, by default, adds surrounding single quotes, so it's becomes
		/// 'it''s'.
		/// </summary>
		public static string PrepareString(string p_String, bool p_doitEtreEntouree = true)
		{
			if (p_doitEtreEntouree)
			{
				return "'" + p_String.Replace("'", "''") + "'";
			}
			return p_String.Replace("'", "''");
		}

		public static void PrepareString(StringBuilder p_String, bool p_doitEtreEntouree = true)
		{
			if (p_doitEtreEntouree)
			{
				p_String.Replace("'", "''");
				p_String.Insert(0, "'");
				p_String.Append("'");
			}
			else
			{
				p_String.Replace("'", "''");
			}
		}

		public static string PrepareDecimal(decimal p_Value)
		{
			// Replacing commas gives a dot as the decimal separator, so a value rendered as 1,5
			// becomes 1.5.
			return Conversions.ToString(p_Value).Replace(",", ".");
		}

		public static string PrepareDate(DateTime p_Date)
		{
			// The quoted slashes are written literally and never replaced by the culture's date
			// separator; the output is month, day and four-digit year between # signs.
			return "#" + p_Date.ToString("MM'/'dd'/'yyyy") + "#";
		}

		public static string PrepareDateTime(DateTime p_Date)
		{
			return "#" + p_Date.ToString("MM'/'dd'/'yyyy HH':'mm':'ss") + "#";
		}

		/// <summary>
		/// Chooses the literal form from the runtime type: a DateTime becomes a date only, the
		/// listed numeric types go through PrepareDecimal, and bool becomes 1 or 0. Any other type,
		/// decimal included, becomes a quoted, escaped ToString. A null argument throws at GetType.
		/// </summary>
		public static string Prepare(object p_Value)
		{
			Type type = p_Value.GetType();
			if (type == typeof(DateTime))
			{
				return PrepareDate(Conversions.ToDate(p_Value));
			}
			if (type == typeof(DateTime))
			{
				return PrepareDateTime(Conversions.ToDate(p_Value));
			}
			if (type == typeof(int) || type == typeof(double) || type == typeof(long) || type == typeof(short) || type == typeof(byte) || type == typeof(float))
			{
				return PrepareDecimal(Conversions.ToDecimal(p_Value));
			}
			if (type == typeof(bool))
			{
				if (Conversions.ToBoolean(p_Value))
				{
					return PrepareDecimal(decimal.One);
				}
				return PrepareDecimal(decimal.Zero);
			}
			return PrepareString(p_Value.ToString());
		}

		/// <summary>
		/// Gives only the comma-separated ids, with no spaces or parentheses; for example, 1, 2, 3
		/// gives "1,2,3" and an empty list gives "".
		/// </summary>
		public static string ConvertListIdToInClause(System.Collections.Generic.List<int> p_listId)
		{
			StringBuilder stringBuilder = new StringBuilder();
			int l_Dernier = p_listId.Count - 1;
			checked
			{
				for (int i = 0; i <= l_Dernier; i++)
				{
					stringBuilder.Append(Conversions.ToString(p_listId[i]));
					if (i != l_Dernier)
					{
						stringBuilder.Append(",");
					}
				}
				return stringBuilder.ToString();
			}
		}

	}
}
