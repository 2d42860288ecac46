/*
 * Collects ASAP2 conversion formulas under their identifiers, then compiles them in one batch into
 * IEvaluator classes and stores one A2LFormula per identifier in the dictionary itself. The add
 * overloads only queue formula text, after stripping whitespace and checking brackets, in two
 * pending maps; identifiers whose text is identical share one FormulaIdentifier. buildAssembly
 * then writes C# source: an optional static Constants class for system constants, plus one __cf_N
 * class for each distinct usable formula and inverse, whose eval returns NaN on any exception.
 * getConstantOrVariable rewrites each formula into C# and reports its free variable, which becomes
 * the eval parameter. The pending maps are cleared after every build, so formulas must be added
 * again before the next build.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.CodeDom.Compiler;
using bravelia.ASAP2.Properties;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2.Formulas
{
    public sealed class A2LFormulaDict : Dictionary<string, A2LFormula>
    {
        /// <summary>
        /// All five patterns are created in the static constructor; CONSTANTS_REGEX finds
        /// identifier tokens with optional numeric indexers, such as X or MAP[2][3].
        /// </summary>
        static readonly Regex CONSTANTS_REGEX;
        static readonly Regex SYSTEM_CONSTANTS_REGEX;
        static readonly Regex BIT_OPERATION_REGEX;
        static readonly Regex EXPRESSION_REGEX;
        static readonly Regex MEMBER_ACCESS_REGEX;

        /// <summary>
        /// Pending formula text with its optional inverse. One instance may be shared by several
        /// identifiers, so setting fInv on it affects all of them.
        /// </summary>
        sealed class FormulaIdentifier
        {
            internal readonly string f;
            internal string fInv;

            internal FormulaIdentifier(string _f)
            {
                f = _f;
                fInv = null;
            }

            internal FormulaIdentifier(string _f, string _fInv)
            {
                f = _f;
                fInv = _fInv;
            }
        }

        /// <summary>
        /// Maps stripped formula text to the first identifier that registered it, using the default
        /// ordinal comparison whatever the parsing mode, so duplicate formulas are found by exact
        /// text.
        /// </summary>
        readonly IDictionary<string, string> _dictFormulaIdentMap;
        /// <summary>
        /// Maps each identifier to its pending formula, using the same comparer as the dictionary
        /// itself.
        /// </summary>
        readonly IDictionary<string, FormulaIdentifier> _dictFormulaIdents;

        /// <summary>
        /// Queues a formula without an inverse. Brackets are checked only when a parser is given to
        /// report to. If the same text is already registered, this identifier shares that entry,
        /// including any inverse it has.
        /// </summary>
        public void add(A2LParser parser, string ident, string _formula)
        {
            string f = stripFormula(_formula);
            if (string.IsNullOrEmpty(f))
                return;
            if (parser != null && -1 != checkBrackets(f))
            {
                parser.onParserMessage(new ParserEventArgs(parser.Project, MessageType.Error, string.Format(Resources.strFailedSCBracketsCount, f)));
                return;
            }
            if (_dictFormulaIdentMap.TryGetValue(f, out string other_ident))
            {
                _dictFormulaIdents[ident] = _dictFormulaIdents[other_ident];
                return;
            }
            _dictFormulaIdents[ident] = new FormulaIdentifier(f);
            _dictFormulaIdentMap[f] = ident;
        }

        /// <summary>
        /// Queues a formula and its optional inverse, taking the identifier from the name of the
        /// formula's parent node. If the inverse strips to nothing or has unbalanced brackets, the
        /// whole formula is dropped. For duplicate text, the shared entry keeps any inverse it
        /// already has and adopts this one only if it had none.
        /// </summary>
        public void add(A2LParser parser, A2LFORMULA formula)
        {
            var parent = formula.Parent;
            string ident = parent.Name;
            string fStr = stripFormula(formula.Formula);
            if (string.IsNullOrEmpty(fStr))
                return;
            if (-1 != checkBrackets(fStr))
            {
                parser.onParserMessage(new ParserEventArgs(parent, MessageType.Error, string.Format(Resources.strFailedBracketsCount, string.Empty)));
                return;
            }
            string fInvStr = null;
            if (!string.IsNullOrEmpty(formula.FormulaInv))
            {
                fInvStr = stripFormula(formula.FormulaInv);
                if (string.IsNullOrEmpty(fInvStr))
                    return;
                if (-1 != checkBrackets(fInvStr))
                {
                    parser.onParserMessage(new ParserEventArgs(parent, MessageType.Error, string.Format(Resources.strFailedBracketsCount, "inverse ")));
                    return;
                }
            }
            if (_dictFormulaIdentMap.TryGetValue(fStr, out string other_ident))
            {
                var other = _dictFormulaIdents[other_ident];
                if (other.fInv == null)
                    other.fInv = fInvStr;
                _dictFormulaIdents[ident] = other;
                return;
            }
            _dictFormulaIdents[ident] = new FormulaIdentifier(fStr, fInvStr);
            _dictFormulaIdentMap[fStr] = ident;
        }

        /// <summary>
        /// Accepts only text made of letters, digits, operators, brackets, '$' and whitespace, with
        /// no '.' followed by a letter or underscore and no comment markers. Text that fails is
        /// never placed into generated source.
        /// </summary>
        static bool isExpression(string f)
        {
            return EXPRESSION_REGEX.IsMatch(f)
                && !MEMBER_ACCESS_REGEX.IsMatch(f)
                && !f.Contains("//")
                && !f.Contains("/*");
        }

        /// <summary>
        /// Both builders close the eval method and the class that buildAssembly opened. The
        /// parameter is named x when the formula has no free variable.
        /// </summary>
        static string getEvalFormula(string f) => "public double eval(double x){try{return " + f + ";} catch {return double.NaN;}}}";

        static string getEvalFormula(string p, string f) => "public double eval(double " + p + "){try{return " + f + ";} catch {return double.NaN;}}}";

        /// <summary>
        /// Generates, compiles and loads all pending formulas. On success it adds one A2LFormula
        /// per identifier whose forward formula compiled, then reports the elapsed time in
        /// milliseconds from Environment.TickCount.
        /// </summary>
        public void buildAssembly(A2LParser parser, IDictionary<string, string> systemConstants)
        {
            try
            {
                int ticks = Environment.TickCount;
                var s = new StringBuilder();
                // When at least one constant is emitted, the constants class also writes the
                // namespace header, so the check below adds the header only while s is still
                // empty.
                if (systemConstants != null)
                    buildSystemConstants(s, systemConstants);
                var evaluators = new Dictionary<string, string>();
                int idx = 0;
                foreach (var it_ident in _dictFormulaIdents)
                {
                    var f = it_ident.Value;
                    // Several identifiers can share one FormulaIdentifier, and separate entries
                    // can hold the same text; each distinct text gets only one class.
                    if (!evaluators.ContainsKey(f.f))
                    {
                        if (!isExpression(f.f))
                            continue;
                        if (s.Length == 0)
                            s.AppendLine("using System;\r\nusing bravelia.ASAP2;\r\nnamespace bravelia.ASAP2.Formulas\r\n{");
                        string formula = f.f;
                        var param = getConstantOrVariable(ref formula);
                        // A formula that is just one bare name, such as X, is skipped.
                        if (param.Count == 1 && param[0] == formula)
                            continue;
                        // Only one distinct free variable is allowed. For X*X the list holds X
                        // twice, which is one distinct name, so eval takes double X; X+Y is
                        // skipped.
                        if (param.Distinct().Count() > 1)
                            continue;
                        s.AppendFormat("public sealed class {0} : IEvaluator{{", string.Format("__cf_{0}", idx));
                        evaluators[f.f] = idx.ToString();
                        ++idx;
                        if (param.Count == 0)
                            s.AppendLine(getEvalFormula(formula));
                        else
                            s.AppendLine(getEvalFormula(param[0], formula));

                        // The inverse gets its own class only if it passes the same checks. If it
                        // has more than one free variable, the forward class is kept and the
                        // identifier ends up with no inverse.
                        if (f.fInv != null && !evaluators.ContainsKey(f.fInv) && isExpression(f.fInv))
                        {
                            formula = f.fInv;
                            param = getConstantOrVariable(ref formula);
                            if (param.Distinct().Count() > 1)
                                continue;
                            s.AppendFormat("public sealed class {0} : IEvaluator{{", string.Format("__cf_{0}", idx));
                            evaluators[f.fInv] = idx.ToString();
                            ++idx;
                            if (param.Count == 0)
                                s.AppendLine(getEvalFormula(formula));
                            else
                                s.AppendLine(getEvalFormula(param[0], formula));
                        }
                    }
                }

                if (s.Length == 0)
                    return;

                // Closes the namespace opened by the header.
                s.Append("}");
                var asm = Helpers.Extensions.compileAssembly(s.ToString(), parser);
                if (asm == null)
                    return;

                foreach (var it_ident in _dictFormulaIdents)
                {
                    var ident = it_ident.Key;
                    var f = it_ident.Value;

                    // Identifiers whose forward formula was skipped get no entry. An inverse is
                    // attached only when its text was compiled too.
                    if (evaluators.TryGetValue(f.f, out string cf))
                    {
                        var e = (IEvaluator)Activator.CreateInstance(asm.GetType(string.Format("bravelia.ASAP2.Formulas.__cf_{0}", cf)));
                        IEvaluator inv = null;
                        if (f.fInv != null && evaluators.TryGetValue(f.fInv, out string cfinv))
                        {
                            inv = (IEvaluator)Activator.CreateInstance(asm.GetType(string.Format("bravelia.ASAP2.Formulas.__cf_{0}", cfinv)));
                        }
                        this[ident] = new A2LFormula(e, inv);
                    }
                }
                if (parser != null)
                    parser.onParserMessage(new ParserEventArgs(parser.Project, MessageType.Info, string.Format(Resources.strFormulaCompileMsg, (Environment.TickCount - ticks))));
            }
            finally
            {
                // Runs even when compiling fails or throws, so pending formulas never carry over
                // into a later build.
                _dictFormulaIdents.Clear();
                _dictFormulaIdentMap.Clear();
            }
        }

        /// <summary>
        /// Rewrites f into C# and returns every unresolved name in order of occurrence, duplicates
        /// included. First, $(NAME) becomes Constants.NAME. Names after a '.', and the class name
        /// Constants itself, are left alone. Names that CToCSharpMath.getFunction maps are replaced
        /// as whole words. The name e, in either case, is neither replaced nor returned, and every
        /// other name is returned as a variable. Last, each name directly before |, &amp; or ^ is
        /// cast to long, so X&amp;3 becomes (long)X&amp;3.
        /// </summary>
        static IList<string> getConstantOrVariable(ref string f)
        {
            var unknown = new List<string>();
            var formula = new StringBuilder(f);
            var tempConstConv = new HashSet<string>();
            var constants = SYSTEM_CONSTANTS_REGEX.Matches(f);
            for (int i = 0; i < constants.Count; i++)
            {
                string origConstant = constants[i].Groups[1].Value;
                string systemConstant = string.Format("Constants.{0}", origConstant);
                formula.Replace("$(" + origConstant + ")", systemConstant);
                _ = tempConstConv.Add(systemConstant);
            }
            f = formula.ToString();
            var variables = CONSTANTS_REGEX.Matches(f);
            for (int i = 0; i < variables.Count; i++)
            {
                string origVar = variables[i].Groups[1].Value;
                bool isContained = tempConstConv.Contains(origVar)
                    || (variables[i].Index > 0 && f[variables[i].Index - 1] == '.')
                    || (origVar == "Constants" && variables[i].Index + origVar.Length < f.Length && f[variables[i].Index + origVar.Length] == '.');
                if (!isContained)
                {
                    var func = CToCSharpMath.getFunction(origVar);
                    if (!string.IsNullOrEmpty(func))
                    {
                        // The lookarounds limit the replacement to whole names not preceded by a
                        // dot, so the same letters inside a longer identifier stay untouched.
                        formula = new StringBuilder(Regex.Replace(formula.ToString(), @"(?<![A-Za-z0-9_.])" + Regex.Escape(origVar) + @"(?![A-Za-z0-9_])", func));
                        _ = tempConstConv.Add(origVar);
                    }
                    else if (!origVar.Equals("e", StringComparison.OrdinalIgnoreCase))
                        unknown.Add(origVar);
                }
            }
            f = formula.ToString();
            f = BIT_OPERATION_REGEX.Replace(f, x =>
            {
                return x.Groups[0].Value.Replace(x.Groups[1].Value, "(long)" + x.Groups[1].Value);
            });
            return unknown;
        }

        /// <summary>
        /// Removes spaces, tabs and line feeds. Walking backwards keeps indices in f and s aligned
        /// for the characters not yet visited.
        /// </summary>
        static string stripFormula(string f)
        {
            var s = new StringBuilder(f);
            for (int i = s.Length - 1; i >= 0; --i)
            {
                switch (f[i])
                {
                    case ' ':
                    case '\t':
                    case '\n':
                        s.Remove(i, 1);
                        break;
                }
            }
            return s.ToString();
        }

        /// <summary>
        /// Returns -1 when round brackets balance; otherwise it returns the first ')' with no open
        /// '(' or, for an unclosed '(', the last index. Both (x and x)( give 1.
        /// </summary>
        static int checkBrackets(string f)
        {
            int brackets = 0;
            for (int i = 0; i < f.Length; ++i)
            {
                if (f[i] == '(')
                    ++brackets;
                else if (f[i] == ')')
                    --brackets;
                if (brackets < 0)
                    return i; // bracket closed, although not opened
            }
            if (brackets != 0)
                return f.Length - 1;
            return -1;
        }

        /// <summary>
        /// Emits a static Constants class into sb, skipping keys that are not one whole identifier
        /// token. Values that parse as numbers are written with invariant culture. Other values are
        /// written only if they pass isExpression, and are skipped when the unresolved names joined
        /// together equal the whitespace-free value, as for a bare name FOO. The namespace and
        /// class header is prepended, and the class closed, only when some constant was written.
        /// </summary>
        static void buildSystemConstants(StringBuilder sb, IDictionary<string, string> constants)
        {
            var constSb = new StringBuilder();
            constSb.AppendLine("using System;\r\nusing bravelia.ASAP2;\r\nnamespace bravelia.ASAP2.Formulas\r\n{");
            constSb.AppendLine("static class Constants\r\n{");
            double d = 0;
            foreach (var kvp in constants)
            {
                var m = CONSTANTS_REGEX.Match(kvp.Key);
                if (m.Success && m.Length == kvp.Key.Length)
                {
                    if (kvp.Value.tryParse2DoubleVal(out d))
                        sb.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, "internal static readonly double {0} = {1};\r\n", kvp.Key, d);
                    else
                    {
                        string f = kvp.Value;
                        if (!isExpression(f))
                            continue;
                        var param = getConstantOrVariable(ref f);
                        var strParam = new StringBuilder();
                        foreach (var p in param)
                            strParam.Append(p);
                        if (strParam.Length == 0 || strParam.ToString() != f.Replace(" ", string.Empty).Replace("\t", string.Empty))
                        {
                            var cname = kvp.Key.Trim().Replace(" ", "_0_").Replace("\t", "_0_");
                            sb.AppendFormat("internal static readonly double {0} = {1};\r\n", cname, f);
                        }
                    }
                }
            }
            if (sb.Length > 0)
            {
                sb.Insert(0, constSb);
                sb.AppendLine("}");
            }
        }

        #region Ctors

        /// <summary>
        /// Identifiers compare case-sensitive only with strict parsing.
        /// </summary>
        public A2LFormulaDict(bool strictParsing) : base(strictParsing ? StringComparer.Ordinal : StringComparer.OrdinalIgnoreCase)
        {
            _dictFormulaIdentMap = new Dictionary<string, string>();
            _dictFormulaIdents = new Dictionary<string, FormulaIdentifier>(Comparer);
        }

        /// <summary>
        /// SYSTEM_CONSTANTS_REGEX captures NAME in $(NAME), and BIT_OPERATION_REGEX captures a name
        /// directly followed by |, &amp; or ^.
        /// </summary>
        static A2LFormulaDict()
        {
            CONSTANTS_REGEX = new Regex(@"([A-Z_]+[A-Z0-9_]*(\[\d+\])*)", RegexOptions.IgnoreCase);
            SYSTEM_CONSTANTS_REGEX = new Regex(@"\$\(([A-Z_]+[A-Z0-9_]*(\[\d+\])*)\)", RegexOptions.IgnoreCase);
            BIT_OPERATION_REGEX = new Regex(@"([A-Z_]+[A-Z0-9_]*(\[\d+\])*)[\|\&\^]", RegexOptions.IgnoreCase);
            EXPRESSION_REGEX = new Regex(@"\A[A-Za-z0-9_.,()\[\]+\-*/%&|^~<>!=?:$\s]*\z");
            MEMBER_ACCESS_REGEX = new Regex(@"\.\s*[A-Za-z_]");
        }

        #endregion
    }
}
