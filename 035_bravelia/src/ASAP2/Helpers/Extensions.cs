using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System;
using bravelia.Helpers;

namespace bravelia.ASAP2.Helpers {

	public static class Extensions {
		#region Static attributes

		/// <summary>
		/// Strictness setting the cached dictionaries were built with.
		/// </summary>
		static bool cachedStrictParsing;

		static readonly IDictionary<Type, Dictionary<String, object>> enumDicts = new Dictionary<Type, Dictionary<string, object>>();

		#endregion

		#region Extension methods

		/// <summary>
		/// Parses the enumeration Value
		/// </summary>
		/// <typeparam name="T">enum type</typeparam>
		/// <param name="str">string value</param>
		/// <param name="parser">A2L parser</param>
		/// <param name="n">parser node</param>
		/// <param name="ignoreCase">ignore character case</param>
		/// <returns>value of specified enum type</returns>
		internal static T parseEnum<T>(this string str, A2LParser parser, A2LNODE n = null, bool ignoreCase = false) where T : struct {
			if (ignoreCase) {
				// This path bypasses the cache, and case is ignored only when parsing is not
				// strict.
				if (!Enum.TryParse(str, !parser.StrictParsing, out T value)) {
					if (n != null)
						parser.onParserMessage(new ParserEventArgs(n, MessageType.Warning, String.Format(Properties.Resources.strInvalidEnum, str, typeof(T).Name)));
					return default(T);
				}
				return value;
			}
			// The cache is static and shared by all parsers. A parser with a different strictness
			// rebuilds it, because the comparer depends on that setting.
			lock (enumDicts) {
				if (cachedStrictParsing != parser.StrictParsing) {
					cachedStrictParsing = parser.StrictParsing;
					// reset dictionaries
					enumDicts.Clear();
				}
				Type t = typeof(T);
				if (!enumDicts.TryGetValue(t, out Dictionary<string, object> dict)) {
					StringComparer sc = cachedStrictParsing ? StringComparer.Ordinal : StringComparer.OrdinalIgnoreCase;
					dict = new Dictionary<string, object>(sc);
					enumDicts[t] = dict;
					foreach (object val in Enum.GetValues(t))
						dict[val.ToString()] = val;
				}
				// An unknown name returns default(T). The warning is reported only when a node is
				// given.
				bool bFound = dict.TryGetValue(str, out object oResult);
				if (!bFound && n != null)
					parser.onParserMessage(new ParserEventArgs(n, MessageType.Warning, String.Format(Properties.Resources.strInvalidEnum, str, t.Name)));
				return bFound ? (T)oResult : default(T);
			}
		}

		/// <summary>
		/// True for the characteristic types without axes (VALUE, ASCII, VAL_BLK).
		/// </summary>
		public static bool HasOneDim(this CHAR_TYPE charType) => charType < CHAR_TYPE.CURVE;

		/// <summary>
		/// Remove escape characters from input string
		/// </summary>
		/// <param name="input">input string</param>
		/// <returns>unescaped string</returns>
		public static string unescapeStr(this string input) {
			// The builder is created at the first escape, so input without backslashes comes back
			// as the same instance.
			StringBuilder sb = null;
			for (int i = 0; i < input.Length; i++) {
				char c = input[i];
				// A trailing lone backslash is copied unchanged.
				if (c != '\\' || i >= input.Length - 1) {
					sb?.Append(c);
					continue;
				}
				if (sb == null) {
					sb = new StringBuilder();
					sb.Append(input, 0, i);
				}
				c = input[++i];
				switch (c) {
					case '"':
					case '\\':
					case '`':
						sb.Append(c);
						break;
					case 't':
						sb.Append('\t');
						break;
					case 'r':
						sb.Append('\r');
						break;
					case 'n':
						sb.Append('\n');
						break;
					// Unknown escapes keep both characters, so "\x" stays "\x".
					default:   // skipp escape character on other situations
						sb.Append(input[i - 1]);
						sb.Append(c);
						break;
				}
			}
			return sb != null ? sb.ToString() : input;
		}

		/// <summary>
		/// Compiles formula source in memory against System.dll and ASAP2If.dll from this
		/// assembly's folder. On errors the source is written to a temp .cs file so the messages
		/// can point at real line and column positions, and null is returned.
		/// </summary>
		internal static System.Reflection.Assembly compileAssembly(string source, A2LParser parser = null) {
			var assembly = Assembly.GetExecutingAssembly();
			string fileName = Path.ChangeExtension(Path.GetRandomFileName(), ".cs");
			string path = Path.Combine(Path.GetTempPath(), fileName);

			string exePath = Path.GetDirectoryName(new Uri(assembly.EscapedCodeBase).LocalPath);

			using (var provider = new Microsoft.CSharp.CSharpCodeProvider()) {
				var compilerparams = new CompilerParameters {
					TreatWarningsAsErrors = false,
					IncludeDebugInformation = false,
					GenerateInMemory = true
				};
				compilerparams.ReferencedAssemblies.AddRange(new[] { "System.dll", Path.Combine(exePath, "ASAP2If.dll") });
				CompilerResults results = provider.CompileAssemblyFromSource(compilerparams, source);

				if (results.Errors?.HasErrors == true) {
					File.WriteAllText(path, source);
					if (parser != null) parser.MacroFileName = path;
					foreach (CompilerError err in results.Errors)
						parser?.onParserMessage(new ParserEventArgs(parser.Project, MessageType.Warning, String.Format(Properties.Resources.strFormulaCompError, err.ErrorText, err.Line, err.Column, path)));
					return null;
				}
				return results.CompiledAssembly;
			}
		}
		#endregion
	}
}
