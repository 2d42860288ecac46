/*
 * Reads a block-structured text description made of /begin and /end nodes into a tree rooted at an
 * A2LPROJECT, writes that tree back as text or XML, and rebuilds it from XML. A text parse runs
 * parse, then parseStream, then finishParsing, then checkLinks. parseStream scans characters
 * through a small state machine, keeps open nodes on a stack and splices /include files into its
 * buffer. finishParsing hands the name tables filled by addToDictionaries to the project, and
 * checkLinks resolves references and reports problems. Every ParserEventArgs message goes through
 * onParserMessage, which also keeps the error and warning counts, and StrictParsing selects the
 * name-table comparer, so it has to be set before parsing.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Numerics;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using System.Linq;
using System.Xml.Serialization;
using bravelia.Helpers;
using bravelia.Logging;
using bravelia.ASAP2.Helpers;
using bravelia;
using bravelia.ASAP2.CCP;
using bravelia.ASAP2.Formulas;
using bravelia.ASAP2.XCP;
using bravelia.ASAP2.Properties;

namespace bravelia.ASAP2
{
	public sealed partial class A2LParser: IDisposable
	{
		/// <summary>
		/// Number of characters read per chunk. includeFile replaces it with the size of each
		/// spliced buffer, so later reads fill the whole enlarged array.
		/// </summary>
		private int mBufferSize = (65536);
		private A2LPROJECT mProject;
		/// <summary>
		/// Name tables filled by addToDictionaries while parsing. finishParsing hands these same
		/// instances to the project, and createDictionaries and the constructor build them with the
		/// comparer that StrictParsing selects.
		/// </summary>
		private IDictionary<string,A2LMEASUREMENT> mMeasDict;
		private IDictionary<string,A2LRECORD_LAYOUT_REF> mCharDict;
		private IDictionary<string,A2LREFBASE> mFuncDict;
		private IDictionary<string,A2LREFBASE> mGroupDict;
		private IDictionary<string,A2LCOMPU_METHOD> mCompDict;
		private IDictionary<string,A2LRECORD_LAYOUT> mRecLayDict;
		private IDictionary<string,A2LCOMPU_TAB> mCompTabDict;
		private IDictionary<string,A2LCOMPU_VTAB> mCompVTabDict;
		private IDictionary<string,A2LUNIT> mUnitDict;
		private IDictionary<string,A2LVIRTUAL> mVirtualDict;
		private IDictionary<string,A2LBLOB> mBlobDict;
		private IDictionary<string,A2LTYPEDEF> mTypeDefDict;
		private IDictionary<string,A2LINSTANCE> mInstanceDict;
		private IDictionary<string,A2LTRANSFORMER> mTransformerDict;
		private IDictionary<string,A2LCOMPU_VTAB_RANGE> mCompVTabRangeDict;
		/// <summary>
		/// Counts every /begin token, including nodes that are dropped later; it only appears in
		/// the completion message.
		/// </summary>
		private int mChildren;
		/// <summary>
		/// Both stay -1 until ASAP2_VERSION and its two numbers are read. A non-numeric value
		/// becomes 0, because int.TryParse writes 0 when it fails.
		/// </summary>
		private int mMajorVersion = (-1),mMinorVersion = (-1);
		private EventHandler<A2LParserProgressEventArgs> mProgressChanged;
		private EventHandler<bravelia.Helpers.ParserEventArgs> mParserMessage;
		/// <summary>
		/// Path of the optional line-by-line copy written during parsing; Dispose deletes it.
		/// </summary>
		private string mTempFile;
		/// <summary>
		/// Dispose deletes this file when the name is set and the file exists.
		/// </summary>
		private string mMacroFile;
		private List<string> mIncludedFiles;
		private static string mVersionString;
		private string mFileName;
		/// <summary>
		/// onParserMessage raises these for each Error and Warning message it passes on.
		/// </summary>
		private int mCountErrors=(0),mCountWarnings=(0);
		/// <summary>
		/// When true, names match case-sensitively and a nested block comment stops the parse. When
		/// false, names match ignoring case and nested comments are only recorded.
		/// </summary>
		private bool mStrictParsing=(true);
		/// <summary>
		/// When false, a node whose name is already in its table is removed from its parent once it
		/// closes.
		/// </summary>
		private bool mKeepDuplicateNodes=(false);
		private bool mLogUnsupportedNodes=(true);

		/// <summary>
		/// Lock-free subscription. The handler is combined with the current delegate and swapped in
		/// with CompareExchange, and the loop retries if another thread changed the field in
		/// between, so concurrent add or remove calls lose no handler.
		/// </summary>
		public event EventHandler<A2LParserProgressEventArgs> ProgressChanged
		{
			add
			{
				EventHandler<A2LParserProgressEventArgs> current = mProgressChanged;
				EventHandler<A2LParserProgressEventArgs> expected;
				do
				{
					expected = current;
					EventHandler<A2LParserProgressEventArgs> updated = (EventHandler<A2LParserProgressEventArgs>)Delegate.Combine(expected, value);
					current = System.Threading.Interlocked.CompareExchange(ref mProgressChanged, updated, expected);
				}
				while ((object)current != expected);
			}
			remove
			{
				EventHandler<A2LParserProgressEventArgs> current = mProgressChanged;
				EventHandler<A2LParserProgressEventArgs> expected;
				do
				{
					expected = current;
					EventHandler<A2LParserProgressEventArgs> updated = (EventHandler<A2LParserProgressEventArgs>)Delegate.Remove(expected, value);
					current = System.Threading.Interlocked.CompareExchange(ref mProgressChanged, updated, expected);
				}
				while ((object)current != expected);
			}
		}

		/// <summary>
		/// Uses the same compare-and-swap loop as ProgressChanged.
		/// </summary>
		public event EventHandler<bravelia.Helpers.ParserEventArgs> ParserMessage
		{
			add
			{
				EventHandler<bravelia.Helpers.ParserEventArgs> current = mParserMessage;
				EventHandler<bravelia.Helpers.ParserEventArgs> expected;
				do
				{
					expected = current;
					EventHandler<bravelia.Helpers.ParserEventArgs> updated = (EventHandler<bravelia.Helpers.ParserEventArgs>)Delegate.Combine(expected, value);
					current = System.Threading.Interlocked.CompareExchange(ref mParserMessage, updated, expected);
				}
				while ((object)current != expected);
			}
			remove
			{
				EventHandler<bravelia.Helpers.ParserEventArgs> current = mParserMessage;
				EventHandler<bravelia.Helpers.ParserEventArgs> expected;
				do
				{
					expected = current;
					EventHandler<bravelia.Helpers.ParserEventArgs> updated = (EventHandler<bravelia.Helpers.ParserEventArgs>)Delegate.Remove(expected, value);
					current = System.Threading.Interlocked.CompareExchange(ref mParserMessage, updated, expected);
				}
				while ((object)current != expected);
			}
		}

		/// <summary>
		/// Set only when parseStream is asked to create the temp copy.
		/// </summary>
		public string TmpFileName
		{
			get
			{
				return this.mTempFile;
			}
			private set
			{
				this.mTempFile = value;
			}
		}

		internal string MacroFileName
		{
			get
			{
				return this.mMacroFile;
			}
			set
			{
				this.mMacroFile = value;
			}
		}

		/// <summary>
		/// Full paths of the files includeFile spliced in successfully, in the order they were
		/// included.
		/// </summary>
		public List<string> IncludedFiles
		{
			get
			{
				return this.mIncludedFiles;
			}
			private set
			{
				this.mIncludedFiles = value;
			}
		}

		/// <summary>
		/// Set once by the static constructor.
		/// </summary>
		public static string Version
		{
			get
			{
				return mVersionString;
			}
			private set
			{
				mVersionString = value;
			}
		}

		/// <summary>
		/// parse(string) sets this before scanning so includeFile can resolve relative include
		/// names against this file's folder; readFromXML also sets it.
		/// </summary>
		public string FileName
		{
			get
			{
				return this.mFileName;
			}
			private set
			{
				this.mFileName = value;
			}
		}

		/// <summary>
		/// Null until a PROJECT node is parsed or XML is read. While it is null, write and
		/// writeToXML return false.
		/// </summary>
		public A2LPROJECT Project
		{
			get
			{
				return this.mProject;
			}
			set
			{
				this.mProject = value;
			}
		}

		public int CountErrors
		{
			get
			{
				return this.mCountErrors;
			}
			private set
			{
				this.mCountErrors = value;
			}
		}

		public int CountWarnings
		{
			get
			{
				return this.mCountWarnings;
			}
			private set
			{
				this.mCountWarnings = value;
			}
		}

		public int MajorVersion
		{
			get
			{
				return this.mMajorVersion;
			}
		}

		public int MinorVersion
		{
			get
			{
				return this.mMinorVersion;
			}
		}

		public bool StrictParsing
		{
			get
			{
				return this.mStrictParsing;
			}
			set
			{
				// Changing the mode rebuilds every parser-side name table with the new comparer
				// and discards the names already collected. Set it before parse, not between parse
				// and use.
				bool changed = this.mStrictParsing != value;
				this.mStrictParsing = value;
				if (changed)
				{
					this.createDictionaries();
				}
			}
		}

		/// <summary>
		/// Builds fresh, empty name tables. The project receives them only in finishParsing.
		/// </summary>
		private void createDictionaries()
		{
			StringComparer stringComparer = this.StrictParsing ? StringComparer.Ordinal : StringComparer.OrdinalIgnoreCase;
			this.mMeasDict = new Dictionary<string, A2LMEASUREMENT>(stringComparer);
			this.mCharDict = new Dictionary<string, A2LRECORD_LAYOUT_REF>(stringComparer);
			this.mFuncDict = new Dictionary<string, A2LREFBASE>(stringComparer);
			this.mGroupDict = new Dictionary<string, A2LREFBASE>(stringComparer);
			this.mCompDict = new Dictionary<string, A2LCOMPU_METHOD>(stringComparer);
			this.mRecLayDict = new Dictionary<string, A2LRECORD_LAYOUT>(stringComparer);
			this.mCompTabDict = new Dictionary<string, A2LCOMPU_TAB>(stringComparer);
			this.mCompVTabDict = new Dictionary<string, A2LCOMPU_VTAB>(stringComparer);
			this.mUnitDict = new Dictionary<string, A2LUNIT>(stringComparer);
			this.mVirtualDict = new Dictionary<string, A2LVIRTUAL>(stringComparer);
			this.mBlobDict = new Dictionary<string, A2LBLOB>(stringComparer);
			this.mTypeDefDict = new Dictionary<string, A2LTYPEDEF>(stringComparer);
			this.mInstanceDict = new Dictionary<string, A2LINSTANCE>(stringComparer);
			this.mTransformerDict = new Dictionary<string, A2LTRANSFORMER>(stringComparer);
			this.mCompVTabRangeDict = new Dictionary<string, A2LCOMPU_VTAB_RANGE>(stringComparer);
		}

		public bool KeepDuplicateNodes
		{
			get
			{
				return this.mKeepDuplicateNodes;
			}
			set
			{
				this.mKeepDuplicateNodes = value;
			}
		}

		public bool LogUnsupportedNodes
		{
			get
			{
				return this.mLogUnsupportedNodes;
			}
			set
			{
				this.mLogUnsupportedNodes = value;
			}
		}

		/// <summary>
		/// Formats the application version as major.minor.build. With a null version each part
		/// interpolates as empty, so the result is "..".
		/// </summary>
		static A2LParser()
		{
			System.Version v = bravelia.Helpers.Extensions.AppVersion;
			Version=$"{v?.Major}.{v?.Minor}.{v?.Build}";
		}

		/// <summary>
		/// Repeats the field initialisers and builds the name tables with the ordinal comparer,
		/// because strict parsing starts switched on.
		/// </summary>
		public A2LParser()
		{
			this.mBufferSize = (65536);
			this.mMajorVersion = (-1);
			this.mMinorVersion = (-1);
			this.mStrictParsing = (true);
			this.mLogUnsupportedNodes = (true);
			this.mIncludedFiles = new List<string>();
			StringComparer stringComparer = this.StrictParsing ? StringComparer.Ordinal : StringComparer.OrdinalIgnoreCase;
			this.mMeasDict = new Dictionary<string, A2LMEASUREMENT>(stringComparer);
			this.mCharDict = new Dictionary<string, A2LRECORD_LAYOUT_REF>(stringComparer);
			this.mFuncDict = new Dictionary<string, A2LREFBASE>(stringComparer);
			this.mGroupDict = new Dictionary<string, A2LREFBASE>(stringComparer);
			this.mCompDict = new Dictionary<string, A2LCOMPU_METHOD>(stringComparer);
			this.mRecLayDict = new Dictionary<string, A2LRECORD_LAYOUT>(stringComparer);
			this.mCompTabDict = new Dictionary<string, A2LCOMPU_TAB>(stringComparer);
			this.mCompVTabDict = new Dictionary<string, A2LCOMPU_VTAB>(stringComparer);
			this.mUnitDict = new Dictionary<string, A2LUNIT>(stringComparer);
			this.mVirtualDict = new Dictionary<string, A2LVIRTUAL>(stringComparer);
			this.mBlobDict = new Dictionary<string, A2LBLOB>(stringComparer);
			this.mTypeDefDict = new Dictionary<string, A2LTYPEDEF>(stringComparer);
			this.mInstanceDict = new Dictionary<string, A2LINSTANCE>(stringComparer);
			this.mTransformerDict = new Dictionary<string, A2LTRANSFORMER>(stringComparer);
			this.mCompVTabRangeDict = new Dictionary<string, A2LCOMPU_VTAB_RANGE>(stringComparer);
		}

		/// <summary>
		/// Opens the file for shared sequential reading and records its name first, because
		/// includeFile needs it for relative paths.
		/// </summary>
		public bool parse(string filename, bool deleteEmptyNodes = false, Encoding encoding = null, bool createTempFile = false)
		{
			using (FileStream stream = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read, Constants.FILE_CACHE, FileOptions.SequentialScan))
			{
				this.FileName = filename;
				return this.parse(stream, deleteEmptyNodes, encoding, createTempFile);
			}
		}

		/// <summary>
		/// Runs the phases in order: tokenising into the tree, validating the tree and handing over
		/// the name tables, then resolving links. checkLinks runs only when finishParsing succeeds,
		/// so unbalanced nodes or comments, or a missing MODULE, return false with no link
		/// diagnostics. A null encoding means Encoding.Default, though a byte-order mark in the
		/// stream still takes precedence.
		/// </summary>
		public bool parse(Stream stream, bool deleteEmptyNodes = false, Encoding encoding = null, bool createTempFile = false)
		{
			int tickCount = Environment.TickCount;
			int nbLines = this.parseStream(stream, deleteEmptyNodes, encoding ?? Encoding.Default, createTempFile);
			// The elapsed milliseconds come from the TickCount difference and only feed the
			// completion message.
			bool finished = this.finishParsing(nbLines, (uint)(Environment.TickCount - tickCount));
			if (!finished)
			{
				return false;
			}
			// Link checking starts only after finishParsing has given the project its name tables.
			this.onParserMessage(new bravelia.Helpers.ParserEventArgs(this.mProject, MessageType.Info, string.Format(Properties.Resources.strStartCheckingLinks)));
			this.checkLinks();
			return finished;
		}

		/// <summary>
		/// Single-pass tokenizer and tree builder. It returns the number of line breaks read, or 0
		/// when the input must be rejected; an empty stream also yields 0, and finishParsing treats
		/// 0 as not a valid file.
		/// </summary>
		private int parseStream(Stream stream, bool deleteEmptyNodes, Encoding encoding, bool createTempFile)
		{
			int nodeDepth = 0;
			int commentDepth = 0;
			int lineCount = 0;
			// Holds the open nodes, innermost on top. currentContext is normally the top entry,
			// but right after /end it briefly holds the closed node until that node's type token
			// is read.
			Stack<NodeContext> stack = new Stack<NodeContext>();
			NodeContext currentContext = NodeContext.Empty;
			// All open nodes share one parameter list. Each context records where its own
			// parameters start, and that range is cut off when the node closes, so the parent's
			// later parameters follow its earlier ones.
			List<string> parameterList = new List<string>();
			StringBuilder tokenBuilder = new StringBuilder();
			StringBuilder lineBuilder = new StringBuilder();
			bool collectingParameters = false;
			bool expectNodeName = false;
			bool readingVersion = false;
			bool stringEnded = false;
			bool expectIncludeName = false;
			bool nodeRemoved = false;
			bool inUnsupportedNode = false;
			int beginLine = 0;
			int totalLength = 0;
			int bufferPos = 0;
			int charCount = 0;
			int bufferLength = 0;
			int ifDataDepth = 0;
			// Used in non-strict mode only. It stores the line where each comment nesting depth
			// was first opened, and these lines are reported if the comments stay unbalanced.
			Dictionary<int, int> nestedCommentLines = new Dictionary<int, int>();
			char c = '\0';
			ParseState state = ParseState.Idle;
			char[] buffer = new char[mBufferSize];
			StreamWriter streamWriter = null;
			string tempFileName;
			string token;
			FileStream tempStream;
			char prevChar;
			int includedLength;
			if (createTempFile)
			{
				// The writer created here owns the temp stream and is closed in the finally block
				// below.
				tempFileName = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
				tempStream = new FileStream(tempFileName, FileMode.Create, FileAccess.Write, FileShare.None, Constants.FILE_CACHE);
				TmpFileName = tempFileName;
				streamWriter = new StreamWriter(tempStream, encoding);
			}
			try
			{

				// BaseStream.Length needs a seekable stream. The total is in bytes while progress
				// counts characters, so progress is approximate.
				StreamReader streamReader = new StreamReader(stream, encoding, detectEncodingFromByteOrderMarks: true);
				totalLength = (int)streamReader.BaseStream.Length;

				// Consumes the buffer one character at a time and refills it when it runs out.
				// includeFile can replace buffer, bufferPos and bufferLength in the middle of this
				// loop.
				while (bufferPos <= bufferLength)
				{
					if (bufferPos == bufferLength)
					{
						bufferLength = streamReader.Read(buffer, 0, mBufferSize);
						if (bufferLength == 0)
						{
							break;
						}
						bufferPos = 0;
					}
					prevChar = c;
					c = buffer[bufferPos];
					bufferPos++;
					charCount++;
					// Raises a progress event once every 1,048,576 characters.
					if (charCount % 1048576 == 0)
					{
						this.onProgressChanged(new A2LParserProgressEventArgs(charCount, totalLength));
					}
					// Captures the raw text of an unsupported node character by character,
					// comments and quotes included, for setContent at its /end.
					if (currentContext.Node is A2LUNSUPPORTEDNODE && collectingParameters)
					{
						currentContext.append(c);
					}
					// While an include name is read, its characters skip line tracking.
					// lineBuilder was cleared at /include, so the temp copy gets the included text
					// in place of the directive.
					if (!expectIncludeName)
					{
						// A CR or a lone LF ends a line, so CRLF counts once. The CR ends the
						// line, and the following LF becomes the first character of the next
						// lineBuilder, which is why a leading \n is skipped when the line is
						// written.
						if (c == '\r' || (c == '\n' && prevChar != '\r'))
						{
							lineCount++;
							if (lineBuilder.Length == 0)
							{
								streamWriter?.WriteLine();
							}
							else
							{
								int lineStart = ((lineBuilder[0] == '\n') ? 1 : 0);
								streamWriter?.WriteLine(lineBuilder.ToString(lineStart, lineBuilder.Length - lineStart));
							}
							lineBuilder.Clear();
							// A line comment ends at the line break, and the break then goes
							// through the whitespace case.
							if (state == ParseState.LineComment)
							{
								state = ParseState.Idle;
							}
						}
						else
						{
							lineBuilder.Append(c);
						}
					}
					if (state == ParseState.LineComment)
					{
						continue;
					}
					// Handles the character after a closing quote. A second quote right away is a
					// doubled quote and is kept as one literal quote, so "a""b" yields a"b. Any
					// other character ends the literal, is not scanned further, and the literal is
					// emitted through the Idle path below.
					if (state == ParseState.StringEnd)
					{
						if (c == '"')
						{
							state = ParseState.StringLiteral;
							tokenBuilder.Append(c);
							continue;
						}
						state = ParseState.Idle;
					}
					else
					{
						bool skipAppend = false;
						switch (c)
						{
							case '*':
								if (prevChar != '/' || state == ParseState.StringLiteral)
								{
									break;
								}
								commentDepth = ((!inUnsupportedNode) ? (commentDepth + 1) : 1);
								if (tokenBuilder.Length > 0)
								{
									tokenBuilder.Remove(tokenBuilder.Length - 1, 1);
								}
								if (state == ParseState.BlockComment && !inUnsupportedNode)
								{
									// Strict mode rejects a nested comment at once with 0 lines,
									// and the finally block still closes the temp writer.
									if (mStrictParsing)
									{
										onParserMessage(new bravelia.Helpers.ParserEventArgs(mProject, MessageType.Error, string.Format(Properties.Resources.strNestedCommentNotAllowed, lineCount + 1)));
										return 0;
									}
									if (!nestedCommentLines.ContainsKey(commentDepth))
									{
										// Only the first line seen for each depth is kept.
										nestedCommentLines[commentDepth] = lineCount + 1;
									}
								}
								state = ParseState.BlockComment;
								skipAppend = true;
								break;
							case '/':
								if (state == ParseState.StringLiteral)
								{
									break;
								}
								if (prevChar == '*')
								{
									commentDepth--;
									if (commentDepth > 0)
									{
										break;
									}
									state = ParseState.Idle;
									skipAppend = true;
									break;
								}
								if (prevChar == '/' && state != ParseState.BlockComment)
								{
									state = ParseState.LineComment;
									tokenBuilder.Clear();
									continue;
								}
								break;
							// Inside a string, a doubled backslash keeps the first backslash and
							// drops the second. Setting c to NUL stops a following quote from
							// being seen as escaped, so a string ending in two backslashes and a
							// quote closes there, keeping one backslash.
							case '\\':
								if (state == ParseState.StringLiteral && prevChar == '\\')
								{
									c = '\0';
									continue;
								}
								break;
							// Quotes inside block comments are ignored. After a backslash, a quote
							// is literal: the backslash is taken off the token and the quote is
							// appended below. Otherwise a quote opens a string, or closes one and
							// sets stringEnded, so that "" still yields an empty parameter.
							case '"':
								if (state == ParseState.BlockComment)
								{
									continue;
								}
								if (prevChar == '\\')
								{
									if (tokenBuilder.Length > 0)
									{
										tokenBuilder.Remove(tokenBuilder.Length - 1, 1);
									}
								}
								else
								{
									if (state == ParseState.StringLiteral)
									{
										state = ParseState.StringEnd;
										stringEnded = true;
										continue;
									}
									state = ParseState.StringLiteral;
									skipAppend = true;
								}
								break;
							// Whitespace ends a bare token and is kept only inside strings.
							case '\t':
							case '\n':
							case '\r':
							case ' ':
								if (state == ParseState.Token)
								{
									state = ParseState.Idle;
								}
								if (state != ParseState.StringLiteral)
								{
									skipAppend = true;
								}
								break;
						}
						// Any other character starts or extends a token. In comment states nothing
						// is appended, because neither Token nor StringLiteral is active.
						if (!skipAppend)
						{
							if (state == ParseState.Idle)
							{
								state = ParseState.Token;
							}
							if (state == ParseState.StringLiteral || state == ParseState.Token)
							{
								tokenBuilder.Append(c);
							}
						}
					}
					// A token is complete only when the state has fallen back to Idle.
					if (state != ParseState.Idle)
					{
						continue;
					}
					// An empty token with no closed string means only whitespace or a comment
					// ended here.
					if (tokenBuilder.Length == 0 && !stringEnded)
					{
						continue;
					}
					stringEnded = false;
					token = tokenBuilder.ToString();
					// ASAP2_VERSION is recognised only outside every node, and the next two tokens
					// are taken as the major and minor version.
					if (stack.Count == 0 && token == "ASAP2_VERSION")
					{
						readingVersion = true;
					}
					else if (readingVersion && mMajorVersion == -1)
					{
						int.TryParse(token, out mMajorVersion);
					}
					else if (readingVersion && mMajorVersion != -1)
					{
						int.TryParse(token, out mMinorVersion);
						readingVersion = false;
					}
					else
					{
						switch (token)
						{
							// The token after /include is a file name, which the default branch
							// passes to includeFile.
							case "/include":
								lineBuilder.Clear();
								expectIncludeName = true;
								break;
							// The token after /begin names the node. beginLine is the zero-based
							// line of the /begin.
							case "/begin":
								mChildren++;
								nodeDepth++;
								expectNodeName = true;
								beginLine = lineCount;
								break;
							// /end closes the top node. The type token that follows reaches the
							// last part of the default branch, which checks that name and returns
							// to the parent.
							case "/end":
								{
									nodeDepth--;
									collectingParameters = false;
									NodeContext endedContext;
									if (stack.Count <= 0)
									{
										endedContext = NodeContext.Empty;
									}
									else
									{
										endedContext = stack.Pop();
									}
									currentContext = endedContext;
									if (endedContext.Node != null)
									{
										// EndLine is the zero-based line on which the /end token
										// finished.
										endedContext.Node.EndLine = lineCount;
										// Leaving an IF_DATA block lowers the depth that marks
										// nodes as nested inside IF_DATA.
										if (endedContext.Node.Type == A2LType.IF_DATA)
										{
											ifDataDepth--;
										}
										// An unsupported node's raw text ends with /end plus the
										// whitespace character that completed it, so 5 characters
										// and any trailing whitespace are cut. For example, "X
										// 1\n/end " becomes "X 1\n" and then "X 1".
										if (endedContext.Content != null && endedContext.Content.Length > 0)
										{
											endedContext.Content.Length -= "/end".Length + 1;
											int contentEnd = endedContext.Content.Length - 1;
											while (contentEnd > 0 && char.IsWhiteSpace(endedContext.Content[contentEnd]))
											{
												contentEnd--;
											}
											endedContext.Content.Length = contentEnd + 1;
											((A2LUNSUPPORTEDNODE)endedContext.Node).setContent(this, ref parameterList, endedContext.ParamStart, endedContext.Content);
											endedContext.Content = null;
										}
										// Format, argument and overflow errors in the parameters
										// are reported against the node but do not drop it,
										// because result stays true.
										bool result = true;
										try
										{
											result = endedContext.Node.parseParameterList(this, ref parameterList, endedContext.ParamStart);
										}
										catch (FormatException exc)
										{
											onParserMessage(new bravelia.Helpers.ParserEventArgs(endedContext.Node, MessageType.Error, string.Format(Properties.Resources.strValueFormatError, exc.Message)));
										}
										catch (ArgumentException e)
										{
											onParserMessage(new bravelia.Helpers.ParserEventArgs(endedContext.Node, MessageType.Error, string.Format(Properties.Resources.strValueFormatError, e.Message)));
										}
										catch (OverflowException e)
										{
											onParserMessage(new bravelia.Helpers.ParserEventArgs(endedContext.Node, MessageType.Error, string.Format(Properties.Resources.strValueOverflowError, e.Message)));
										}
										catch (Exception e)
										{
											onParserMessage(new bravelia.Helpers.ParserEventArgs(endedContext.Node, MessageType.Error, string.Format(Properties.Resources.strValueUnkownError, e.Message)));
										}
										// Drops this node's parameters, so the shared list again
										// ends with the parent's own parameters.
										parameterList.RemoveRange(endedContext.ParamStart, parameterList.Count - endedContext.ParamStart);
										// With deleteEmptyNodes, a node whose parameters were
										// rejected and that has no children is removed and never
										// enters a name table. Otherwise a duplicate name keeps
										// the node out of its table and, unless KeepDuplicateNodes
										// is set, removes it from the tree. The root has no parent
										// and is never removed.
										if (deleteEmptyNodes && !result && (endedContext.Node.Childs == null || endedContext.Node.Childs.Count == 0) && endedContext.Node.Parent != null)
										{
											endedContext.Node.Parent.Childs.Remove(endedContext.Node);
											nodeRemoved = true;
										}
										else if (!addToDictionaries(endedContext.Node) && !mKeepDuplicateNodes && endedContext.Node.Parent != null)
										{
											endedContext.Node.Parent.Childs.Remove(endedContext.Node);
											nodeRemoved = true;
										}
										// Closing any node resets unsupported mode and the comment
										// depth.
										inUnsupportedNode = false;
										commentDepth = 0;
									}
									break;
								}
							default:
								{
									// For the token after /include, the file's text is inserted
									// ahead of the unread part of the buffer, and its byte length
									// is added to the progress total.
									if (expectIncludeName)
									{
										expectIncludeName = false;
										includedLength = includeFile(token, encoding, currentContext.Node, ref bufferPos, ref bufferLength, ref mBufferSize, ref buffer);
										totalLength += includedLength;
										break;
									}
									// Handles the token after /begin by creating the node under
									// the current one. If the current node holds captured raw
									// text, that text is cut at its first slash, which removes the
									// /begin and the name just captured.
									if (expectNodeName)
									{
										collectingParameters = true;
										expectNodeName = false;
										if (currentContext.Node != null && currentContext.Content != null && currentContext.Content.Length > 0)
										{
											int slashIndex = currentContext.Content.ToString().IndexOf('/');
											if (slashIndex >= 0)
											{
												currentContext.Content.Length = slashIndex;
											}
										}
										// ifDataDepth > 0 tells createNode that the node sits
										// inside an IF_DATA block.
										A2LNODE newNode = A2LNODE.createNode(this, currentContext.Node, token, beginLine, ifDataDepth > 0);
										currentContext = new NodeContext(newNode, parameterList.Count);
										// Only the first PROJECT node becomes the root project.
										if (mProject == null && A2LType.PROJECT == newNode.Type)
										{
											mProject = newNode as A2LPROJECT;
										}
										inUnsupportedNode = !(newNode is A2LIF_DATA) && newNode is A2LUNSUPPORTEDNODE;
										stack.Push(currentContext);
										break;
									}
									// An ordinary parameter of the open node. An IF_DATA node
									// without a name takes its first parameter as its name, which
									// also raises the IF_DATA depth for its children.
									if (collectingParameters)
									{
										parameterList.Add(token);
										if (currentContext.Node != null && currentContext.Node.Type == A2LType.IF_DATA && currentContext.Node.Name == null)
										{
											currentContext.Node.Name = token;
											ifDataDepth++;
										}
										break;
									}
									// Reached by the type token after /end. It warns when the
									// token differs from the closed node's type, but not for
									// unsupported nodes and not once any node has been removed,
									// then resumes collecting for the parent.
									collectingParameters = true;
									if (!nodeRemoved && currentContext.Node != null)
									{
										string typeName = currentContext.Node.Type.ToString();
										if (!(currentContext.Node is A2LUNSUPPORTEDNODE) && typeName != token)
										{
											onParserMessage(new bravelia.Helpers.ParserEventArgs(currentContext.Node, MessageType.Warning, string.Format(Properties.Resources.strNodeNameNotConform, lineCount, typeName, token)));
										}
									}
									currentContext = (stack.Count <= 0) ? NodeContext.Empty : stack.Peek();
									break;
								}
						}
					}
					tokenBuilder.Clear();
				}
				// The last line has no trailing break, so it is written without one.
				if (lineBuilder.Length > 0)
				{
					int lineStart = ((lineBuilder[0] == '\n') ? 1 : 0);
					string lastLine = lineBuilder.ToString(lineStart, lineBuilder.Length - lineStart);
					if (lastLine.Length > 0)
					{
						streamWriter?.Write(lastLine);
					}
				}
			}
			finally
			{
				streamWriter?.Dispose();
			}

			// Unbalanced comments are reported first, listing the recorded nesting lines.
			// Unbalanced nodes are reported only if the comments balanced. Either case makes the
			// result 0.
			if (commentDepth > 0)
			{
				StringBuilder commentLines = new StringBuilder();
				foreach (int value in nestedCommentLines.Values)
				{
					commentLines.AppendLine(value.ToString());
				}
				onParserMessage(new bravelia.Helpers.ParserEventArgs(mProject, MessageType.Error, string.Format(Properties.Resources.strCommentNotBalanced, commentLines)));
			}
			else if (nodeDepth != 0)
			{
				onParserMessage(new bravelia.Helpers.ParserEventArgs(mProject, MessageType.Error, string.Format(Properties.Resources.strNodeNotBalanced)));
			}
			onProgressChanged(new A2LParserProgressEventArgs(totalLength, totalLength));
			if (commentDepth > 0 || nodeDepth != 0)
			{
				return 0;
			}
			return lineCount;
		}

		/// <summary>
		/// Reads the whole include file and builds a new buffer: its text, one newline, then the
		/// unread rest of the current buffer. position, length, bufferSize and buffer are replaced
		/// through ref; for example, 100 included characters with 20 unread give a 121-character
		/// buffer scanned from 0. Returns the included file's byte length, or 0 after reporting a
		/// failure.
		/// </summary>
		private int includeFile(string includeName, Encoding encoding, A2LNODE node, ref int position, ref int length, ref int bufferSize, ref char[] buffer)
		{

			string currentDirectory = Environment.CurrentDirectory;
			try
			{
				// A relative name resolves against the main file's folder by switching the
				// process-wide current directory, which is restored in finally.
				if (!Path.IsPathRooted(includeName) && !string.IsNullOrEmpty(FileName))
				{
					Environment.CurrentDirectory = Path.GetDirectoryName(FileName);
				}
				using (StreamReader streamReader = new StreamReader(includeName, encoding, detectEncodingFromByteOrderMarks: true, mBufferSize))
				{
					string includedText = streamReader.ReadToEnd();
					int remaining = length - position;
					int newSize = (bufferSize = includedText.Length + 1 + remaining);
					char[] newBuffer = new char[newSize];
					includedText.CopyTo(0, newBuffer, 0, includedText.Length);
					newBuffer[includedText.Length] = '\n';
					Array.Copy(buffer, position, newBuffer, includedText.Length + 1, remaining);
					buffer = newBuffer;
					position = 0;
					length = newBuffer.Length;
					// The reader was opened from a path, so its base stream is a FileStream whose
					// Name gives the file path.
					IncludedFiles.Add(((FileStream)streamReader.BaseStream).Name);
					onParserMessage(new bravelia.Helpers.ParserEventArgs(node, MessageType.Info, string.Format(Properties.Resources.strRefIncludedFileMsg, Path.GetFileName(includeName))));
					return (int)streamReader.BaseStream.Length;
				}
			}
			catch (Exception ex)
			{
				onParserMessage(new bravelia.Helpers.ParserEventArgs(node, MessageType.Error, string.Format(Properties.Resources.strRefFailedToIncludedMsg, Path.GetFileName(includeName), ex.Message)));
				return 0;
			}
			finally
			{
				Environment.CurrentDirectory = currentDirectory;
			}
		}

		/// <summary>
		/// Writes the tree back as text. If asked, optimizing changes the tree in place before it
		/// is sorted. Names of nodes marked FilterFromWrite are passed to the writer, and both
		/// versions are passed as -1 when useOriginalVersion is false. Only WriterException is
		/// turned into an error message and false; any other exception reaches the caller.
		/// </summary>
		public bool write(string filename, WriterSortMode sortMode = WriterSortMode.None, bool optimize = false, bool optimizeCaseInsensitive = false, bool useOriginalVersion = true)
		{
			if (mProject == null || string.IsNullOrEmpty(filename))
			{
				return false;
			}
			try
			{
				if (optimize)
				{
					mProject.optimize(this, optimizeCaseInsensitive);
				}
				mProject.sortforWriting(sortMode);
				HashSet<string> hashSet = new HashSet<string>();
				foreach (A2LNAMEDNODE item in mProject.enumChildNodes<A2LNAMEDNODE>())
				{
					if (item.FilterFromWrite)
					{
						hashSet.Add(item.Name);
					}
				}
				using (StreamWriter streamWriter = new StreamWriter(filename, append: false, Encoding.Default, Constants.FILE_CACHE))
				{
					mProject.write(streamWriter, "Original file: " + Path.GetFileName(FileName) + (optimize ? "\n   created with optimizing mode" : string.Empty), useOriginalVersion ? mMajorVersion : -1, useOriginalVersion ? mMinorVersion : -1, hashSet);
				}
			}
			catch (WriterException ex)
			{
				onParserMessage(new bravelia.Helpers.ParserEventArgs(ex.Node, MessageType.Error, string.Format(Properties.Resources.strWriterFailed, mProject.Name)));
				return false;
			}
			onParserMessage(new bravelia.Helpers.ParserEventArgs(mProject, MessageType.Info, string.Format(Properties.Resources.strWriterSuccessful, filename)));
			return true;
		}

		/// <summary>
		/// Rebuilds the project's name tables from a deserialized tree. It sets each parent link,
		/// turns empty child lists into null and recurses into children. Unlike addToDictionaries
		/// it assigns through the indexer, so a duplicate name silently replaces the earlier node.
		/// </summary>
		private void registerNode(A2LNODE parent, A2LNODE node)
		{
			node.Parent = parent;
			if (node.Childs?.Count == 0)
			{
				node.Childs = null;
			}
			switch (node.Type)
			{
				case A2LType.MEASUREMENT:
					mProject.MeasDict[node.Name] = node as A2LMEASUREMENT;
					break;
				case A2LType.CHARACTERISTIC:
				case A2LType.AXIS_PTS:
					mProject.CharDict[node.Name] = node as A2LRECORD_LAYOUT_REF;
					break;
				case A2LType.RECORD_LAYOUT:
					{
						A2LRECORD_LAYOUT recordLayout = (A2LRECORD_LAYOUT)node;
						mProject.RecLayDict[node.Name] = recordLayout;
						// Record layouts get five-slot arrays for any layout list the XML left
						// null, because checkLinks and writeToXML index slot 0 directly.
						if (recordLayout.AxisPts == null)
						{
							recordLayout.AxisPts = new A2LRECORD_LAYOUT.AxisPtsLayoutDesc[5];
						}
						if (recordLayout.NoAxisPts == null)
						{
							recordLayout.NoAxisPts = new A2LRECORD_LAYOUT.NoAxisPtsLayoutDesc[5];
						}
						if (recordLayout.SrcAddress == null)
						{
							recordLayout.SrcAddress = new A2LRECORD_LAYOUT.NoAxisPtsLayoutDesc[5];
						}
						if (recordLayout.Offset == null)
						{
							recordLayout.Offset = new A2LRECORD_LAYOUT.NoAxisPtsLayoutDesc[5];
						}
						if (recordLayout.DistOp == null)
						{
							recordLayout.DistOp = new A2LRECORD_LAYOUT.NoAxisPtsLayoutDesc[5];
						}
						if (recordLayout.RipAddr == null)
						{
							recordLayout.RipAddr = new A2LRECORD_LAYOUT.NoAxisPtsLayoutDesc[5];
						}
						if (recordLayout.ShiftOp == null)
						{
							recordLayout.ShiftOp = new A2LRECORD_LAYOUT.NoAxisPtsLayoutDesc[5];
						}
						break;
					}
				case A2LType.FUNCTION:
					mProject.FuncDict[node.Name] = (A2LREFBASE)node;
					break;
				case A2LType.GROUP:
					mProject.GroupDict[node.Name] = (A2LREFBASE)node;
					break;
				case A2LType.COMPU_METHOD:
					mProject.CompDict[node.Name] = (node as A2LCOMPU_METHOD);
					break;
				case A2LType.COMPU_TAB:
					mProject.CompTabDict[node.Name] = (node as A2LCOMPU_TAB);
					break;
				case A2LType.COMPU_VTAB:
					mProject.CompVTabDict[node.Name] = (node as A2LCOMPU_VTAB);
					break;
				case A2LType.COMPU_VTAB_RANGE:
					mProject.CompVTabRangeDict[node.Name] = (node as A2LCOMPU_VTAB_RANGE);
					break;
				case A2LType.UNIT:
					mProject.UnitDict[node.Name] = (node as A2LUNIT);
					break;
				case A2LType.VIRTUAL:
					mProject.VirtualDict[node.Name] = (node as A2LVIRTUAL);
					break;
				case A2LType.BLOB:
					mProject.BlobDict[node.Name] = (node as A2LBLOB);
					break;
				case A2LType.TYPEDEF_STRUCTURE:
				case A2LType.TYPEDEF_MEASUREMENT:
				case A2LType.TYPEDEF_BLOB:
				case A2LType.TYPEDEF_AXIS:
				case A2LType.TYPEDEF_CHARACTERISTIC:
					mProject.TypeDefDict[node.Name] = (node as A2LTYPEDEF);
					break;
				case A2LType.INSTANCE:
					mProject.InstanceDict[node.Name] = (node as A2LINSTANCE);
					break;
				case A2LType.TRANSFORMER:
					mProject.TransformerDict[node.Name] = (node as A2LTRANSFORMER);
					break;
			}
			if (node.Childs == null)
			{
				return;
			}
			foreach (A2LNODE childs in node.Childs)
			{
				registerNode(node, childs);
			}
		}

		/// <summary>
		/// Deserializes a project written by writeToXML. The serializer is given every concrete
		/// A2LNODE subclass in the assembly, so polymorphic children can be read back. The name
		/// tables are created directly on the project rather than in the parser fields, and
		/// registerNode fills them. References are then built for the project and each node, but no
		/// checkLinks validation runs.
		/// </summary>
		public void readFromXML(Stream stream, string filename = null)
		{
			List<Type> source = Assembly.GetAssembly(typeof(A2LNODE)).GetTypes().Where(delegate(Type myType)
			{
				if (myType.IsClass && !myType.IsAbstract)
				{
					return myType.IsSubclassOf(typeof(A2LNODE));
				}
				return false;
			})
				.ToList();
			XmlSerializer xmlSerializer = bravelia.Helpers.Extensions.getXmlSerializer(typeof(A2LPROJECT), source.ToArray());
			mProject = (A2LPROJECT)xmlSerializer.Deserialize(stream);
			StringComparer stringComparer = StrictParsing ? StringComparer.Ordinal : StringComparer.OrdinalIgnoreCase;
			mProject.MeasDict = new Dictionary<string, A2LMEASUREMENT>(stringComparer);
			mProject.CharDict = new Dictionary<string, A2LRECORD_LAYOUT_REF>(stringComparer);
			mProject.RecLayDict = new Dictionary<string, A2LRECORD_LAYOUT>(stringComparer);
			mProject.FuncDict = new Dictionary<string, A2LREFBASE>(stringComparer);
			mProject.GroupDict = new Dictionary<string, A2LREFBASE>(stringComparer);
			mProject.CompDict = new Dictionary<string, A2LCOMPU_METHOD>(stringComparer);
			mProject.CompTabDict = new Dictionary<string, A2LCOMPU_TAB>(stringComparer);
			mProject.CompVTabDict = new Dictionary<string, A2LCOMPU_VTAB>(stringComparer);
			mProject.CompVTabRangeDict = new Dictionary<string, A2LCOMPU_VTAB_RANGE>(stringComparer);
			mProject.UnitDict = new Dictionary<string, A2LUNIT>(stringComparer);
			mProject.VirtualDict = new Dictionary<string, A2LVIRTUAL>(stringComparer);
			mProject.BlobDict = new Dictionary<string, A2LBLOB>(stringComparer);
			mProject.TypeDefDict = new Dictionary<string, A2LTYPEDEF>(stringComparer);
			mProject.InstanceDict = new Dictionary<string, A2LINSTANCE>(stringComparer);
			mProject.TransformerDict = new Dictionary<string, A2LTRANSFORMER>(stringComparer);
			mProject.FormulaDict = new A2LFormulaDict(StrictParsing);
			registerNode(null, mProject);
			FileName = filename;
			((ParserInterfaces.IA2LRefBuilder)mProject)?.buildRefs(this);
			foreach (A2LNODE item in mProject.enumChildNodes<A2LNODE>())
			{
				(item as ParserInterfaces.IA2LRefBuilder)?.buildRefs(this);
			}
		}

		public void readFromXML(string filename)
		{
			// Opens the file exclusively and passes its path on as FileName.
			using (FileStream stream = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.None, Constants.FILE_CACHE))
			{
				readFromXML(stream, filename);
			}
		}

		/// <summary>
		/// Serializes the project as XML by reshaping the tree for the duration of the call and
		/// restoring it in finally, whether or not serialization succeeded. Values equal to their
		/// defaults are nulled so that they are omitted. Nodes to detach are collected first and
		/// removed afterwards, so the tree is not changed while it is being enumerated.
		/// </summary>
		public bool writeToXML(Stream stream, WriterSortMode sortMode = WriterSortMode.None, bool optimize = false, bool optimizeCaseInsensitive = false)
		{
			if (mProject == null)
			{
				return false;
			}
			Dictionary<A2LNODE, A2LNODE> detachedNodes = new Dictionary<A2LNODE, A2LNODE>();
			A2LMOD_PAR modPar = null;
			try
			{
				if (optimize)
				{
					mProject.optimize(this, optimizeCaseInsensitive);
				}
				foreach (A2LNODE node in mProject.enumChildNodes<A2LNODE>())
				{
					switch (node.Type)
					{
						case A2LType.UNSUPPORTED:
						case A2LType.A2ML:
							detachedNodes[node] = node.Parent;
							continue;
						case A2LType.IF_DATA:
							// An IF_DATA block is kept only if its name contains one of the listed
							// keys.
							if (!node.Name.Contains("ASAP1B_CCP") && !node.Name.Contains("ASAP1B_KWP2000") && !node.Name.Contains("XCP") && !node.Name.Contains("XCPplus") && !node.Name.Contains("CANAPE_ADDRESS_UPDATE"))
							{
								detachedNodes[node] = node.Parent;
							}
							break;
					}
					// An instanced address is detached even if no case above matched it.
					if ((node as A2LADDRESS)?.IsInstanced ?? false)
					{
						detachedNodes[node] = node.Parent;
					}
				}
				foreach (KeyValuePair<A2LNODE, A2LNODE> detached in detachedNodes)
				{
					detached.Value.Childs.Remove(detached.Key);
				}
				foreach (A2LADDRESS address in mProject.enumChildNodes<A2LADDRESS>())
				{
					// A display name equal to the name is dropped. On restore it becomes an empty
					// string, not the name.
					if (address.DisplayName.Equals(address.Name))
					{
						address.DisplayName = null;
					}
				}
				foreach (A2LCONVERSION_REF conversionRef in mProject.enumChildNodes<A2LCONVERSION_REF>())
				{
					// The format is dropped when it equals the referenced compu method's format.
					if (!(conversionRef.Format != conversionRef.RefCompuMethod?.Format))
					{
						conversionRef.Format = null;
					}
				}
				// Memory offsets equal to the default array are dropped. modPar is kept so the
				// finally block can restore them.
				modPar = mProject.getNode<A2LMODULE>(false)?.RefModPar;
				if (modPar?.Childs != null)
				{
					foreach (A2LNODE child in modPar.Childs)
					{
						if (child is IA2LMemory iA2LMemory && iA2LMemory.Offsets.SequenceEqual(A2LNODE.DefaultIntArray))
						{
							iA2LMemory.Offsets = null;
						}
					}
				}
				// A layout list whose first slot is empty is written as absent, and finally puts
				// back five empty slots.
				foreach (A2LRECORD_LAYOUT recordLayout in mProject.enumChildNodes<A2LRECORD_LAYOUT>())
				{
					if (recordLayout.AxisPts[0] == null)
					{
						recordLayout.AxisPts = null;
					}
					if (recordLayout.NoAxisPts[0] == null)
					{
						recordLayout.NoAxisPts = null;
					}
					if (recordLayout.SrcAddress[0] == null)
					{
						recordLayout.SrcAddress = null;
					}
					if (recordLayout.Offset[0] == null)
					{
						recordLayout.Offset = null;
					}
					if (recordLayout.DistOp[0] == null)
					{
						recordLayout.DistOp = null;
					}
					if (recordLayout.RipAddr[0] == null)
					{
						recordLayout.RipAddr = null;
					}
					if (recordLayout.ShiftOp[0] == null)
					{
						recordLayout.ShiftOp = null;
					}
					int[] fixNoAxisPts = recordLayout.FixNoAxisPts;
					if (fixNoAxisPts != null && fixNoAxisPts.SequenceEqual(A2LNODE.DefaultIntArray))
					{
						recordLayout.FixNoAxisPts = null;
					}
					if (recordLayout.Reserved.Count == 0)
					{
						recordLayout.Reserved = null;
					}
				}
				// Sorting changes the live tree's order, and the restore does not undo it.
				mProject.sortforWriting(sortMode);
				using (XmlTextWriter xmlTextWriter = new XmlTextWriter(stream, Encoding.UTF8))
				{
					xmlTextWriter.Formatting = Formatting.Indented;
					// Indentation follows the user setting; any other value leaves the
					// XmlTextWriter defaults.
					switch (Settings.Default.WriterIndent)
					{
						case WriterIndent.Tab:
							xmlTextWriter.Indentation = 1;
							xmlTextWriter.IndentChar = '\t';
							break;
						case WriterIndent.Space:
							xmlTextWriter.Indentation = 2;
							xmlTextWriter.IndentChar = ' ';
							break;
					}
					// Only the node types the project uses are registered with the serializer. The
					// empty namespace mapping keeps the xsi and xsd declarations off the root
					// element.
					XmlSerializer xmlSerializer = bravelia.Helpers.Extensions.getXmlSerializer(typeof(A2LPROJECT), mProject.UsedTypes());
					XmlSerializerNamespaces xmlSerializerNamespaces = new XmlSerializerNamespaces();
					xmlSerializerNamespaces.Add("", "");
					xmlSerializer.Serialize(xmlTextWriter, mProject, xmlSerializerNamespaces);
				}
				return true;
			}
			catch (Exception ex){
				LogManager.GetLogger(typeof(A2LParser)).Fatal("Caught exception", ex);
				// XmlSerializer wraps the real cause in an InvalidOperationException, so the inner
				// message is shown when there is one.
				onParserMessage(new bravelia.Helpers.ParserEventArgs(mProject, MessageType.Error, string.Format(Properties.Resources.strWriterXMLFailed, mProject.Name, ex.InnerException?.Message ?? ex.Message)));
				return false;
			}
			finally
			{
				// Restores the in-memory shape. Nulls become empty strings or default arrays,
				// including values that were already null before the call.
				foreach (A2LADDRESS address in mProject.enumChildNodes<A2LADDRESS>())
				{
					if (address.DisplayName == null)
					{
						address.DisplayName = string.Empty;
					}
				}
				foreach (A2LCONVERSION_REF conversionRef in mProject.enumChildNodes<A2LCONVERSION_REF>())
				{
					if (conversionRef.Format == null)
					{
						conversionRef.Format = string.Empty;
					}
				}
				foreach (A2LRECORD_LAYOUT recordLayout in mProject.enumChildNodes<A2LRECORD_LAYOUT>())
				{
					if (recordLayout.AxisPts == null)
					{
						recordLayout.AxisPts = new A2LRECORD_LAYOUT.AxisPtsLayoutDesc[5];
					}
					if (recordLayout.NoAxisPts == null)
					{
						recordLayout.NoAxisPts = new A2LRECORD_LAYOUT.NoAxisPtsLayoutDesc[5];
					}
					if (recordLayout.SrcAddress == null)
					{
						recordLayout.SrcAddress = new A2LRECORD_LAYOUT.NoAxisPtsLayoutDesc[5];
					}
					if (recordLayout.Offset == null)
					{
						recordLayout.Offset = new A2LRECORD_LAYOUT.NoAxisPtsLayoutDesc[5];
					}
					if (recordLayout.DistOp == null)
					{
						recordLayout.DistOp = new A2LRECORD_LAYOUT.NoAxisPtsLayoutDesc[5];
					}
					if (recordLayout.RipAddr == null)
					{
						recordLayout.RipAddr = new A2LRECORD_LAYOUT.NoAxisPtsLayoutDesc[5];
					}
					if (recordLayout.ShiftOp == null)
					{
						recordLayout.ShiftOp = new A2LRECORD_LAYOUT.NoAxisPtsLayoutDesc[5];
					}
					if (recordLayout.FixNoAxisPts == null)
					{
						recordLayout.FixNoAxisPts = (int[])A2LNODE.DefaultIntArray.Clone();
					}
					if (recordLayout.Reserved == null)
					{
						recordLayout.Reserved = new List<A2LRECORD_LAYOUT.NoAxisPtsLayoutDesc>();
					}
				}
				if (modPar?.Childs != null)
				{
					foreach (A2LNODE child2 in modPar.Childs)
					{
						if (child2 is IA2LMemory iA2LMemory2 && iA2LMemory2.Offsets == null)
						{
							iA2LMemory2.Offsets = A2LNODE.DefaultIntArray;
						}
					}
				}
				// Detached nodes are added back to the parents recorded before removal.
				foreach (KeyValuePair<A2LNODE, A2LNODE> detached in detachedNodes)
				{
					detached.Value.Childs.Add(detached.Key);
				}
			}
		}

		/// <summary>
		/// Creates or truncates the file. The success message is reported only by this overload,
		/// not by the stream overload.
		/// </summary>
		public bool writeToXML(string filename, WriterSortMode sortMode = WriterSortMode.None, bool optimize = false, bool optimizeCaseInsensitive = false)
		{
			bool result = false;
			using (FileStream stream = new FileStream(filename, FileMode.Create, FileAccess.ReadWrite, FileShare.None, Constants.FILE_CACHE))
			{
				result = writeToXML(stream, sortMode, optimize, optimizeCaseInsensitive);
				if (result)
				{
					onParserMessage(new bravelia.Helpers.ParserEventArgs(mProject, MessageType.Info, string.Format(Properties.Resources.strWriterSuccessful, filename)));
				}
			}
			return result;
		}

		/// <summary>
		/// Builds references for the project and then for each node, and reports naming and
		/// consistency problems. The per-node type tests form an else-if chain, so a node that
		/// matches an earlier branch skips the later ones. An ArgumentNullException while checking
		/// one node is reported against that node and the loop goes on. The final message gives the
		/// node count and the elapsed milliseconds.
		/// </summary>
		private void checkLinks()
		{
			TimeSpan elapsed = TimeBase.Elapsed;
			int nodeCount = 0;
			((ParserInterfaces.IA2LRefBuilder)mProject)?.buildRefs(this);
			foreach (A2LNODE node in mProject.enumChildNodes<A2LNODE>())
			{
				try
				{
					nodeCount++;
					(node as ParserInterfaces.IA2LRefBuilder)?.buildRefs(this);
					if (node is A2LNAMEDNODE)
					{
						// Warns on names that fail isValidIdentifier, and on names for which
						// CToCSharpMath.getFunction returns a non-empty result.
						if (!string.IsNullOrEmpty(node.Name) && !isValidIdentifier(node.Name))
						{
							onParserMessage(new bravelia.Helpers.ParserEventArgs(node, MessageType.Warning, string.Format(Properties.Resources.strInvalidIdentifier, node.Name)));
						}
						if (!string.IsNullOrEmpty(CToCSharpMath.getFunction(node.Name)))
						{
							onParserMessage(new bravelia.Helpers.ParserEventArgs(node, MessageType.Warning, string.Format(Properties.Resources.strIdentIsReserved, node.Name)));
						}
					}
					if (node is A2LCONVERSION_REF conversionRef)
					{
						if (conversionRef.RefCompuMethod == A2LCOMPU_METHOD.NotFound)
						{
							onParserMessage(new bravelia.Helpers.ParserEventArgs(conversionRef, MessageType.Error, string.Format(Properties.Resources.strMissingCompuMethod, conversionRef.Conversion)));
						}
						// The format must match FormatMatcher over its whole length. A match
						// covering only part of the string, such as a valid prefix followed by
						// extra characters, is rejected.
						if (!string.IsNullOrEmpty(conversionRef.Format))
						{
							Match match = A2LCOMPU_METHOD.FormatMatcher.Match(conversionRef.Format);
							if (!match.Success || match.Value.Length != conversionRef.Format.Length)
							{
								onParserMessage(new bravelia.Helpers.ParserEventArgs(conversionRef, MessageType.Warning, string.Format(Properties.Resources.strInvalidFormatStr, conversionRef.Format)));
							}
						}
					}
					if (node is A2LMOD_PAR)
					{
						// Each system constant name is checked the same way, but the warning names
						// the MOD_PAR node, not the constant.
						foreach (string key in (node as A2LMOD_PAR).SystemConstants.Keys)
						{
							if (!string.IsNullOrEmpty(CToCSharpMath.getFunction(key)))
							{
								onParserMessage(new bravelia.Helpers.ParserEventArgs(node, MessageType.Warning, string.Format(Properties.Resources.strConstNameIsReserved, node.Name)));
							}
						}
					}
					else if (node is A2LAXIS_DESCR axisDescr)
					{
						if (axisDescr.RefCompuMethod == A2LCOMPU_METHOD.NotFound)
						{
							onParserMessage(new bravelia.Helpers.ParserEventArgs(node, MessageType.Error, string.Format(Properties.Resources.strMissingCompuMethod, axisDescr.Conversion)));
						}
						// An empty input quantity or NO_INPUT_QUANTITY needs no measurement.
						if (!string.IsNullOrEmpty(axisDescr.InputQuantity) && axisDescr.InputQuantity != "NO_INPUT_QUANTITY" && axisDescr.RefMeasurement == null)
						{
							onParserMessage(new bravelia.Helpers.ParserEventArgs(node, MessageType.Error, string.Format(Properties.Resources.strMissingInputQuantity, axisDescr.InputQuantity)));
						}
						// COM_AXIS and RES_AXIS need a resolved AXIS_PTS reference, and CURVE_AXIS
						// needs a resolved curve axis. Other axis types need nothing here.
						switch (axisDescr.AxisType)
						{
							case AXIS_TYPE.COM_AXIS:
							case AXIS_TYPE.RES_AXIS:
								if (axisDescr.RefAxisPtsRef == null)
								{
									onParserMessage(new bravelia.Helpers.ParserEventArgs(node, MessageType.Error, string.Format(Properties.Resources.strMissingAxisPtsRef, axisDescr.AxisPtsRef)));
								}
								break;
							case AXIS_TYPE.CURVE_AXIS:
								if (axisDescr.RefCurveAxisRef == null)
								{
									onParserMessage(new bravelia.Helpers.ParserEventArgs(node, MessageType.Error, string.Format(Properties.Resources.strMissingCurveAxisRef, axisDescr.CurveAxisRef)));
								}
								break;
						}
					}
					else if (node is A2LAXIS_PTS axisPts)
					{
						if (!string.IsNullOrEmpty(axisPts.InputQuantity) && axisPts.InputQuantity != "NO_INPUT_QUANTITY" && axisPts.RefMeasurement == null)
						{
							onParserMessage(new bravelia.Helpers.ParserEventArgs(axisPts, MessageType.Error, string.Format(Properties.Resources.strMissingInputQuantity, axisPts.InputQuantity)));
						}
						A2LRECORD_LAYOUT refRecordLayout = axisPts.RefRecordLayout;
						if (refRecordLayout == null)
						{
							onParserMessage(new bravelia.Helpers.ParserEventArgs(axisPts, MessageType.Error, string.Format(Properties.Resources.strMissingRecordLayout, axisPts.RecordLayout)));
							// Without a record layout, the remaining AXIS_PTS checks are skipped.
							continue;
						}
						// A layout with no X slot and no X rescale axis is repaired when another
						// slot is set: that entry moves to X, is renamed AXIS_PTS_X, and its fixed
						// point count moves to slot 0. For example, if only slot 1 is set and the
						// old FixNoAxisPts[1] is 7, the new FixNoAxisPts[0] is 7. The layout is
						// shared, so later users see the repaired form.
						if (refRecordLayout.AxisPts[0] == null && refRecordLayout.AxisRescaleX == null)
						{
							int firstAxisIndex = refRecordLayout.AxisPts.ToList().FindIndex(0, (x) => x != null);
							// FindIndex returns -1 when every slot is empty, which is reported as
							// a missing X layout. 0 cannot occur, because slot 0 was just found
							// empty.
							if (firstAxisIndex > 0)
							{
								A2LRECORD_LAYOUT.AxisPtsLayoutDesc val = refRecordLayout.AxisPts[firstAxisIndex];
								onParserMessage(new bravelia.Helpers.ParserEventArgs(refRecordLayout, MessageType.Warning, string.Format(Properties.Resources.strMissingAxis2Layout, "X", val.Name)));
								val.Name = "AXIS_PTS_X";
								refRecordLayout.AxisPts = new A2LRECORD_LAYOUT.AxisPtsLayoutDesc[5]
								{
							val,
							null,
							null,
							null,
							null
								};
								int[] fixNoAxisPts = refRecordLayout.FixNoAxisPts;
								refRecordLayout.FixNoAxisPts = (int[])A2LNODE.DefaultIntArray.Clone();
								refRecordLayout.FixNoAxisPts[0] = fixNoAxisPts[firstAxisIndex];
							}
							else
							{
								onParserMessage(new bravelia.Helpers.ParserEventArgs(refRecordLayout, MessageType.Error, string.Format(Properties.Resources.strMissingAxisLayout, "X")));
							}
						}
					}
					else if (node is A2LCOMPU_METHOD compuMethod)
					{
						if (!string.IsNullOrEmpty(compuMethod.Format))
						{
							Match match2 = A2LCOMPU_METHOD.FormatMatcher.Match(compuMethod.Format);
							if (!match2.Success || match2.Value.Length != compuMethod.Format.Length)
							{
								onParserMessage(new bravelia.Helpers.ParserEventArgs(compuMethod, MessageType.Warning, string.Format(Properties.Resources.strInvalidFormatStr, compuMethod.Format)));
							}
						}
						switch (compuMethod.ConversionType)
						{
							// Table-based conversions must resolve their COMPU_TAB reference.
							case CONVERSION_TYPE.TAB_INTP:
							case CONVERSION_TYPE.TAB_NOINTP:
							case CONVERSION_TYPE.TAB_VERB:
								if (compuMethod.RefCompuTab == null)
								{
									onParserMessage(new bravelia.Helpers.ParserEventArgs(compuMethod, MessageType.Error, string.Format(Properties.Resources.strMissingTabConversion, compuMethod.CompuTabRef)));
								}
								break;
						}
					}
					else if (node is A2LREFERENCE reference)
					{
						try
						{
							// Reading ReferencedNodes resolves the listed names. The value is
							// discarded; only a ParserException for an unresolved name matters.
							_ = reference.ReferencedNodes;
						}
						catch (ParserException ex)
						{
							onParserMessage(new bravelia.Helpers.ParserEventArgs(node, MessageType.Error, ex.Message));
						}
					}
					else if (node is A2LVARIANT_CODING)
					{
						checkVariantCoding(node as A2LVARIANT_CODING);
					}
					else if (node is A2LXCP_ON_CAN)
					{
						A2LXCP_ON_CAN xcpOnCan = (node as A2LXCP_ON_CAN);
						checkCANId(node, xcpOnCan.CANIDCmd);
						checkCANId(node, xcpOnCan.CANIDResp);
						checkCANId(node, xcpOnCan.CANIDBroadcast);
					}
					else if (node is A2LXCP_DAQ_LIST_CAN_ID)
					{
						checkCANId(node, (node as A2LXCP_DAQ_LIST_CAN_ID).CANId);
					}
					else if (node is A2LCCP_TP_BLOB)
					{
						A2LCCP_TP_BLOB tpBlob = (node as A2LCCP_TP_BLOB);
						checkCANId(node, tpBlob.CANIDCmd);
						checkCANId(node, tpBlob.CANIDResp);
					}
					else if (node is A2LCCP_QP_BLOB)
					{
						checkCANId(node, (node as A2LCCP_QP_BLOB).CANId);
					}
					else if (node is A2LRECORD_LAYOUT_REF)
					{
						A2LRECORD_LAYOUT_REF recordLayoutRef = (node as A2LRECORD_LAYOUT_REF);
						A2LRECORD_LAYOUT refRecordLayout2 = recordLayoutRef.RefRecordLayout;
						if (refRecordLayout2 == null)
						{
							onParserMessage(new bravelia.Helpers.ParserEventArgs(recordLayoutRef, MessageType.Error, string.Format(Properties.Resources.strMissingRecordLayout, recordLayoutRef.RecordLayout)));
						}
						// A characteristic's layout must define function values, and its extended
						// limits must enclose the plain limits. The number of AXIS_DESCR children
						// must fit the type: 1 for CURVE, 2 for MAP, 3 for CUBOID, 4 for CUBE_4
						// and 5 for CUBE_5. VAL_BLK and ASCII need a non-zero Number or a
						// MatrixDim.
						A2LCHARACTERISTIC characteristic = node as A2LCHARACTERISTIC;
						if (characteristic != null)
						{
							if (refRecordLayout2 != null && refRecordLayout2.FncValues == null)
							{
								onParserMessage(new bravelia.Helpers.ParserEventArgs(refRecordLayout2, MessageType.Error, Properties.Resources.strMissingFncValuesInRecordLayout));
							}
							if (characteristic.UpperLimitEx < characteristic.UpperLimit)
							{
								onParserMessage(new bravelia.Helpers.ParserEventArgs(characteristic, MessageType.Warning, string.Format(Properties.Resources.strUpperLimitViolation, characteristic.ToString())));
							}
							if (characteristic.LowerLimitEx > characteristic.LowerLimit)
							{
								onParserMessage(new bravelia.Helpers.ParserEventArgs(characteristic, MessageType.Warning, string.Format(Properties.Resources.strLowerLimitViolation, characteristic.ToString())));
							}
							List<A2LAXIS_DESCR> nodeList = characteristic.getNodeList<A2LAXIS_DESCR>(false);
							switch (characteristic.CharType)
							{
								case CHAR_TYPE.VAL_BLK:
								case CHAR_TYPE.ASCII:
									if (characteristic.Number == 0 && characteristic.MatrixDim == null)
									{
										onParserMessage(new bravelia.Helpers.ParserEventArgs(characteristic, MessageType.Error, string.Format(Properties.Resources.strMissingCountElements, characteristic.ToString())));
									}
									break;
								case CHAR_TYPE.CURVE:
									if (nodeList.Count != 1)
									{
										onParserMessage(new bravelia.Helpers.ParserEventArgs(characteristic, MessageType.Error, string.Format(Properties.Resources.strMissingAxisDesc, characteristic.ToString())));
									}
									break;
								case CHAR_TYPE.MAP:
									if (nodeList.Count != 2)
									{
										onParserMessage(new bravelia.Helpers.ParserEventArgs(characteristic, MessageType.Error, string.Format(Properties.Resources.strMissingAxisDesc, characteristic.ToString())));
									}
									break;
								case CHAR_TYPE.CUBOID:
									if (nodeList.Count != 3)
									{
										onParserMessage(new bravelia.Helpers.ParserEventArgs(characteristic, MessageType.Error, string.Format(Properties.Resources.strMissingAxisDesc, characteristic.ToString())));
									}
									break;
								case CHAR_TYPE.CUBE_4:
									if (nodeList.Count != 4)
									{
										onParserMessage(new bravelia.Helpers.ParserEventArgs(characteristic, MessageType.Error, string.Format(Properties.Resources.strMissingAxisDesc, characteristic.ToString())));
									}
									break;
								case CHAR_TYPE.CUBE_5:
									if (nodeList.Count != 5)
									{
										onParserMessage(new bravelia.Helpers.ParserEventArgs(characteristic, MessageType.Error, string.Format(Properties.Resources.strMissingAxisDesc, characteristic.ToString())));
									}
									break;
							}
							if (refRecordLayout2 != null)
							{
								// Each STD_AXIS at position i needs the layout's axis slot i. In
								// the message, positions 0 to 4 are named X, Y, Z, 4 and 5.
								for (int i = 0; i < nodeList.Count; i++)
								{
									if (nodeList[i].AxisType == AXIS_TYPE.STD_AXIS && refRecordLayout2.AxisPts[i] == null)
									{
										string axisName;
										switch (i)
										{
											case 0:
												axisName = "X";
												break;
											case 1:
												axisName = "Y";
												break;
											case 2:
												axisName = "Z";
												break;
											case 3:
												axisName = "4";
												break;
											default:
												axisName = "5";
												break;
										}
										onParserMessage(new bravelia.Helpers.ParserEventArgs(refRecordLayout2, MessageType.Error, string.Format(Properties.Resources.strMissingAxisLayout, axisName)));
									}
								}
							}
						}
					}
					else if (node is A2LSTRUCTURE_COMPONENT)
					{
						A2LSTRUCTURE_COMPONENT structureComponent = node as A2LSTRUCTURE_COMPONENT;
						if (structureComponent.RefTypedef == null)
						{
							onParserMessage(new bravelia.Helpers.ParserEventArgs(structureComponent, MessageType.Error, string.Format(Properties.Resources.strMissingTypedef, structureComponent.TypedefName)));
						}
					}
				}
				catch (ArgumentNullException ex2)
				{
					onParserMessage(new bravelia.Helpers.ParserEventArgs(node, MessageType.Error, string.Format(Properties.Resources.strNullArgumentErr, ex2.Message)));
				}
			}
			onParserMessage(new bravelia.Helpers.ParserEventArgs(mProject, MessageType.Info, string.Format(Properties.Resources.strNodeCompletedMsg, nodeCount, (TimeBase.Elapsed - elapsed).TotalMilliseconds)));
		}

		/// <summary>
		/// Checks one VARIANT_CODING block. Criteria are indexed by name first, and a later
		/// duplicate replaces an earlier one. A criterion is warned about when its selection
		/// characteristic or measurement does not resolve, and when both resolve.
		/// </summary>
		private void checkVariantCoding(A2LVARIANT_CODING variantCoding)
		{
			Dictionary<string, A2LVAR_CRITERION> criteria = new Dictionary<string, A2LVAR_CRITERION>();
			foreach (A2LVAR_CRITERION criterion in variantCoding.enumChildNodes<A2LVAR_CRITERION>())
			{
				criteria[criterion.Name] = criterion;
				if (!string.IsNullOrEmpty(criterion.VarSelectionCharacteristic) && criterion.RefVarSelectionCharacteristic == null)
				{
					onParserMessage(new bravelia.Helpers.ParserEventArgs(criterion, MessageType.Warning, string.Format(Properties.Resources.strMissingVarSelectionCharacteristic, criterion.VarSelectionCharacteristic)));
				}
				if (!string.IsNullOrEmpty(criterion.VarMeasurement) && criterion.RefVarMeasurement == null)
				{
					onParserMessage(new bravelia.Helpers.ParserEventArgs(criterion, MessageType.Warning, string.Format(Properties.Resources.strMissingVarMeasurement, criterion.VarMeasurement)));
				}
				if (criterion.RefVarMeasurement != null && criterion.RefVarSelectionCharacteristic != null)
				{
					onParserMessage(new bravelia.Helpers.ParserEventArgs(criterion, MessageType.Warning, string.Format(Properties.Resources.strVarMeasurementSelection, criterion.VarMeasurement, criterion.VarSelectionCharacteristic)));
				}
			}
			// Each VAR_CHARACTERISTIC must name an entry in the project's characteristic table and
			// list only known criterion names.
			foreach (A2LVAR_CHARACTERISTIC varCharacteristic in variantCoding.getNodeList<A2LVAR_CHARACTERISTIC>(false))
			{
				if (!mProject.CharDict.ContainsKey(varCharacteristic.Name))
				{
					onParserMessage(new bravelia.Helpers.ParserEventArgs(varCharacteristic, MessageType.Error, string.Format(Properties.Resources.strMissingVarCharacteristic, varCharacteristic.Name)));
				}
				foreach (string criterionValue in varCharacteristic.CriterionValues)
				{
					if (!criteria.ContainsKey(criterionValue))
					{
						onParserMessage(new bravelia.Helpers.ParserEventArgs(varCharacteristic, MessageType.Error, string.Format(Properties.Resources.strMissingCriterion, criterionValue)));
					}
				}
			}
			foreach (A2LVAR_FORBIDDEN_COMB forbiddenComb in variantCoding.enumChildNodes<A2LVAR_FORBIDDEN_COMB>())
			{
				// Each forbidden pair must name a known criterion and one of that criterion's
				// values.
				foreach (KeyValuePair<string, string> forbiddenDict in forbiddenComb.ForbiddenDict)
				{
					if (!criteria.TryGetValue(forbiddenDict.Key, out A2LVAR_CRITERION value))
					{
						onParserMessage(new bravelia.Helpers.ParserEventArgs(forbiddenComb, MessageType.Error, string.Format(Properties.Resources.strMissingCriterion, forbiddenDict.Key)));
					}
					else if (!value.CriterionValues.Contains(forbiddenDict.Value))
					{
						onParserMessage(new bravelia.Helpers.ParserEventArgs(value, MessageType.Error, string.Format(Properties.Resources.strMissingCriterionValue, forbiddenDict.Value)));
					}
				}
			}
		}

		/// <summary>
		/// uint.MaxValue marks an unset identifier and is skipped. Otherwise the extended flag is
		/// split off and the rest is masked, and an identifier without the flag that exceeds the
		/// standard-identifier mask is an error.
		/// </summary>
		private void checkCANId(A2LNODE node, uint canId)
		{
			if (canId != uint.MaxValue)
			{
				bool isExtended = (canId & bravelia.Comm.CAN.CANProvider.CAN_EXT_FLAG) != 0;
				uint rawId = canId & bravelia.Comm.CAN.CANProvider.CAN_EXT_ID_MASK;
				if (!isExtended && rawId > bravelia.Comm.CAN.CANProvider.CAN_STD_ID_MASK)
				{
					onParserMessage(new bravelia.Helpers.ParserEventArgs(node, MessageType.Error, string.Format(Properties.Resources.strWrongExtCANIdDef, canId)));
				}
			}
		}

		/// <summary>
		/// Accepts the parse only with a project root and a non-zero line count; parseStream
		/// returns 0 for unbalanced input. A project without a MODULE is rejected before the
		/// completion message is sent. On success the parser's own name tables, not copies, become
		/// the project's, and a new formula table follows the strict setting.
		/// </summary>
		private bool finishParsing(int lines, uint elapsedMs)
		{
			bool isValid = mProject != null && lines > 0;
			if (!isValid)
			{
				onParserMessage(new bravelia.Helpers.ParserEventArgs(null, MessageType.Error, Properties.Resources.strNotAnA2LFile));
			}
			else
			{
				A2LMODULE node;
				if ((node = mProject.getNode<A2LMODULE>(false)) == null)
				{
					onParserMessage(new bravelia.Helpers.ParserEventArgs(mProject, MessageType.Error, Properties.Resources.strInvalidPrjMissingModule));
					return false;
				}
				mProject.MeasDict = mMeasDict;
				mProject.CharDict = mCharDict;
				mProject.RecLayDict = mRecLayDict;
				mProject.FuncDict = mFuncDict;
				mProject.GroupDict = mGroupDict;
				mProject.CompDict = mCompDict;
				mProject.CompTabDict = mCompTabDict;
				mProject.CompVTabDict = mCompVTabDict;
				mProject.CompVTabRangeDict = mCompVTabRangeDict;
				mProject.UnitDict = mUnitDict;
				mProject.VirtualDict = mVirtualDict;
				mProject.BlobDict = mBlobDict;
				mProject.TypeDefDict = mTypeDefDict;
				mProject.InstanceDict = mInstanceDict;
				mProject.TransformerDict = mTransformerDict;
				mProject.FormulaDict = new A2LFormulaDict(StrictParsing);
			}
			// The completion message shows Unknown when no version was read.
			onParserMessage(new bravelia.Helpers.ParserEventArgs(mProject, MessageType.Info, string.Format(Properties.Resources.strParsingCompleted, (mMajorVersion > -1) ? $"{mMajorVersion}.{mMinorVersion}" : "Unknown", lines, mChildren, elapsedMs)));
			return isValid;
		}

		/// <summary>
		/// Clears the project before throwing, so Project reads null afterwards.
		/// </summary>
		private void throwNonCompliant(string message)
		{
			mProject = null;
			throw new NonCompliantException(message);
		}

		private void throwNonCompliant(int line, string message)
		{
			// Line counts inside the parser are zero-based, and the message shows them one-based.
			throwNonCompliant($"Line {line + 1}: {message}");
		}

		/// <summary>
		/// Reads up to five consecutive integer parameters starting at index and advances index
		/// past them, stopping at the first non-integer. For example, ["3","4","X"] read from 0
		/// gives {3,4} with index 2. A non-integer at the start returns null and leaves index
		/// unchanged.
		/// </summary>
		internal static int[] parseIntArray(ref int index, ref List<string> parameters)
		{
			List<int> values = new List<int>();
			long result = 0;
			while (values.Count < 5 && index < parameters.Count)
			{
				if (!parameters[index].tryParse2IntVal(out result))
				{
					break;
				}
				values.Add((int)result);
				index++;
			}
			if (values.Count == 0)
			{
				return null;
			}
			return values.ToArray();
		}

		/// <summary>
		/// Requires an ASCII letter or underscore first, then ASCII letters, digits, underscore,
		/// dot or square brackets. So a.b[0] passes, while 1abc and a-b fail. Null or empty is
		/// invalid.
		/// </summary>
		private static bool isValidIdentifier(string name)
		{
			if (string.IsNullOrEmpty(name))
			{
				return false;
			}
			bool result = true;
			for (int i = 0; result && i < name.Length; i++)
			{
				char c = name[i];
				if (i > 0)
				{
					result = ((c >= 'A' && c <= 'Z') || (c >= 'a' && c <= 'z') || (c >= '0' && c <= '9') || c == '_' || c == ']' || c == '[' || c == '.');
				}
				else
				{
					result = ((c >= 'A' && c <= 'Z') || (c >= 'a' && c <= 'z') || c == '_');
				}
			}
			return result;
		}

		/// <summary>
		/// Adds a closed node to the table for its type. Add throws on a duplicate key, which is
		/// reported as a warning and returns false so the caller can drop the node; types without a
		/// table return true. For example, under strict parsing Speed and SPEED are different keys,
		/// otherwise the second is a duplicate.
		/// </summary>
		private bool addToDictionaries(A2LNODE node)
		{
			try
			{
				switch (node.Type)
				{
					case A2LType.MEASUREMENT:
						mMeasDict.Add(node.Name, node as A2LMEASUREMENT);
						// A measurement with a VIRTUAL child also goes into the virtual table,
						// under the measurement's name.
						if (node.getNode<A2LVIRTUAL>() is A2LVIRTUAL virt)
							mVirtualDict.Add(node.Name, virt);
						break;
					case A2LType.AXIS_PTS:
					case A2LType.CHARACTERISTIC:
						mCharDict.Add(node.Name, node as A2LRECORD_LAYOUT_REF);
						break;
					case A2LType.FUNCTION:
						mFuncDict.Add(node.Name, node as A2LFUNCTION);
						break;
					case A2LType.GROUP:
						mGroupDict.Add(node.Name, node as A2LGROUP);
						break;
					case A2LType.COMPU_METHOD:
						mCompDict.Add(node.Name, node as A2LCOMPU_METHOD);
						break;
					case A2LType.COMPU_TAB:
						mCompTabDict.Add(node.Name, node as A2LCOMPU_TAB);
						break;
					case A2LType.COMPU_VTAB:
						mCompVTabDict.Add(node.Name, node as A2LCOMPU_VTAB);
						break;
					case A2LType.COMPU_VTAB_RANGE:
						mCompVTabRangeDict.Add(node.Name, node as A2LCOMPU_VTAB_RANGE);
						break;
					case A2LType.RECORD_LAYOUT:
						mRecLayDict.Add(node.Name, node as A2LRECORD_LAYOUT);
						break;
					case A2LType.UNIT:
						mUnitDict.Add(node.Name, node as A2LUNIT);
						break;
					case A2LType.BLOB:
						mBlobDict.Add(node.Name, node as A2LBLOB);
						break;
					case A2LType.TYPEDEF_STRUCTURE:
					case A2LType.TYPEDEF_MEASUREMENT:
					case A2LType.TYPEDEF_BLOB:
					case A2LType.TYPEDEF_AXIS:
					case A2LType.TYPEDEF_CHARACTERISTIC:
						mTypeDefDict.Add(node.Name, node as A2LTYPEDEF);
						break;
					case A2LType.INSTANCE:
						mInstanceDict.Add(node.Name, node as A2LINSTANCE);
						break;
					case A2LType.TRANSFORMER:
						mTransformerDict.Add(node.Name, node as A2LTRANSFORMER);
						break;
				}
				return true;
			}
			catch (ArgumentException)
			{
				onParserMessage(new bravelia.Helpers.ParserEventArgs(mProject, MessageType.Warning, string.Format(Properties.Resources.strRefAlreadyExisting, node.Type.ToString(), node.Name)));
				return false;
			}
		}

		/// <summary>
		/// Public so nodes can report through the same channel. It updates the counts before
		/// raising ParserMessage, so a handler already sees the new totals.
		/// </summary>
		public void onParserMessage(bravelia.Helpers.ParserEventArgs e)
		{
			switch (e.Type)
			{
				case MessageType.Error:
					CountErrors++;
					break;
				case MessageType.Warning:
					CountWarnings++;
					break;
			}
			mParserMessage?.Invoke(this, e);
		}

		private void onProgressChanged(A2LParserProgressEventArgs e)
		{
			mProgressChanged?.Invoke(this, e);
		}

		/// <summary>
		/// Deletes the temp copy and the macro file when they exist, ignoring any deletion failure.
		/// </summary>
		public void Dispose()
		{
			if (!string.IsNullOrEmpty(TmpFileName) && File.Exists(TmpFileName))
			{
				try
				{
					File.Delete(TmpFileName);
				}
				catch
				{
				}
			}
			if (!string.IsNullOrEmpty(MacroFileName))
			{
				if (!File.Exists(MacroFileName))
				{
					return;
				}
				try
				{
					File.Delete(MacroFileName);
				}
				catch
				{
				}
			}
		}

		/// <summary>
		/// Holds one open node: the node itself, where its parameters start in the shared list, and
		/// a raw text buffer of 4096 characters to start. The buffer is filled only for unsupported
		/// nodes. Empty stands for no open node, with a null node, null content and a start of 0.
		/// </summary>
		private sealed class NodeContext
		{
			internal readonly A2LNODE Node;

			internal StringBuilder Content;

			internal readonly int ParamStart;

			internal static readonly NodeContext Empty;

			static NodeContext()
			{
				Empty = new NodeContext();
			}

			internal NodeContext(A2LNODE node, int paramStart)
			{
				Node = node;
				ParamStart = paramStart;
				Content = new StringBuilder(1024 * 4);
			}

			private NodeContext()
			{
			}

			/// <summary>
			/// Tolerates null content, so appending to Empty or to a closed context does nothing.
			/// </summary>
			internal void append(char c)
			{
				Content?.Append(c);
			}
		}
	}
}
