/*
 * Models DWARF debugging-information entries as a tree of attribute-bearing nodes. Template
 * entries are built with only a tag and a children flag. The copy constructor turns a template
 * into an instance keyed by RefId: it clones the attribute list and resolves a specification link
 * through the caller's offset dictionary. Instances are linked through Parent and Childs. Lookups
 * walk upward (getParent, RootEntry, getVariable) or fall back to the specification entry
 * (getAttribute). Subclasses add compile-unit data, array bounds, variable addresses and member
 * bit offsets, and CompilationUnitHeader reads the unit header fields that address decoding needs.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace bravelia.Symbols.ELF.DWARF
{
	/// <summary>
	/// One attribute of an entry: its code, its encoding form and a decoded Value that internal
	/// code fills in after construction.
	/// </summary>
	public sealed class Attribute
	{
		public readonly DW_AT AT;
		public readonly DW_FORM FORM;

		public object Value { get; internal set; }

		internal Attribute(DW_AT at,
			DW_FORM form)
		{
			this.AT = at;
			this.FORM = form;
		}

		/// <summary>
		/// Copies the Value reference, so a byte[] value is shared between the copy and the source,
		/// not duplicated.
		/// </summary>
		internal Attribute(Attribute src)
		{
			this.AT = src.AT;
			this.FORM = src.FORM;
			this.Value = src.Value;
		}

		/// <summary>
		/// Byte-array values print as dash-separated hex pairs, so bytes 1 and 10 give "name =
		/// 01-0A"; any other value uses its own ToString.
		/// </summary>
		public override string ToString()
		{
			byte[] data = this.Value as byte[];
			if (data != null)
				return string.Format("{0} = {1}", AT, BitConverter.ToString(data));
			return string.Format("{0} = {1}", AT, Value);
		}
	}

	public class AbbrevEntry
	{
		string mName;
		/// <summary>
		/// Cached nearest compile-unit ancestor; AbbrevEntryCU sets it to itself in its
		/// constructor.
		/// </summary>
		protected internal AbbrevEntryCU mRootEntry;
		/// <summary>
		/// Entry named by DW_AT.specification, resolved once in the constructor; getAttribute falls
		/// back to it for attributes this entry lacks.
		/// </summary>
		protected internal readonly AbbrevEntry mSpecEntry;
		AbbrevEntry mParent;
		List<AbbrevEntry> mChilds;

		public readonly DW_TAG TAG;
		/// <summary>
		/// Key of this entry in the offset dictionary; the template constructor leaves it at 0.
		/// </summary>
		public readonly long RefId;
		public readonly bool HasChilds;
		public AbbrevEntry Parent { get { return mParent; } set { mParent = value; } }
		public List<AbbrevEntry> Childs { get { return mChilds; } set { mChilds = value; } }
		/// <summary>
		/// Ordered list rather than a dictionary, so duplicate codes can coexist; getAttribute
		/// returns the first match.
		/// </summary>
		public readonly List<Tuple<DW_AT, Attribute>> Attributes;
		/// <summary>
		/// Cached after the first read; an entry without a name yields the empty string, which is
		/// cached too and not looked up again.
		/// </summary>
		public string Name
		{
			get
			{
				if (mName == null)
					mName = getAttribute(DW_AT.name)?.Value.ToString() ?? string.Empty;
				return mName;
			}
		}
		/// <summary>
		/// Resolved lazily through getParent; when there is no compile-unit ancestor it stays null
		/// and the walk repeats on each access.
		/// </summary>
		public AbbrevEntryCU RootEntry
		{
			get
			{
				if (mRootEntry == null)
					mRootEntry = getParent<AbbrevEntryCU>();
				return mRootEntry;
			}
		}
		/// <summary>
		/// These flags test only whether the attribute is present, not its value.
		/// </summary>
		public bool IsDeclaration
		{
			get { return this.getAttribute(DW_AT.declaration) != null; }
		}
		public bool IsPrototyped
		{
			get { return this.getAttribute(DW_AT.prototyped) != null; }
		}
		public bool HasTypeInfo
		{
			get { return this.getAttribute(DW_AT.type) != null; }
		}

		internal AbbrevEntry(DW_TAG tag, bool children)
		{
			this.TAG = tag;
			this.HasChilds = children;
			this.Attributes = new List<Tuple<DW_AT, Attribute>>();
			mChilds = new List<AbbrevEntry>();
		}

		/// <summary>
		/// Each attribute gets a new Attribute object, so later changes to an instance's attributes
		/// do not touch the template. The specification value is unboxed as long, so it must be
		/// stored as a boxed long. The target must already be in entries when this runs, otherwise
		/// mSpecEntry stays null.
		/// </summary>
		internal AbbrevEntry(AbbrevEntry parent, long refId,
			AbbrevEntry src, IDictionary<long, AbbrevEntry> entries)
		{
			this.Parent = parent;
			this.RefId = refId;
			this.TAG = src.TAG;
			this.HasChilds = src.HasChilds;
			this.Attributes = new List<Tuple<DW_AT, Attribute>>();
			foreach (Tuple<DW_AT, Attribute> tattribute in src.Attributes)
				this.Attributes.Add(new Tuple<DW_AT, Attribute>(tattribute.Item1, new Attribute(tattribute.Item2)));
			mChilds = new List<AbbrevEntry>();
			Attribute atvalue = getAttribute(DW_AT.specification);
			if (atvalue != null && entries != null)
				entries.TryGetValue((long)atvalue.Value, out this.mSpecEntry);
		}

		/// <summary>
		/// Starts at this entry itself and climbs parents until it finds a variable tag; throws if
		/// the root is reached without one.
		/// </summary>
		public AbbrevEntry getVariable()
		{
			AbbrevEntry ret = this;
			while (ret.TAG != DW_TAG.variable)
			{
				if (ret.Parent != null)
				{
					ret = ret.Parent;
					continue;
				}
				throw new InvalidOperationException("Invalid call on getVariable!");
			}
			return ret;
		}

		/// <summary>
		/// Prefers an explicit bit size; otherwise it converts bytes to bits, so byte_size 4 gives
		/// 32, and an entry with neither attribute gives 0.
		/// </summary>
		public ulong getSize()
		{
			var attr = getAttribute(DW_AT.bit_size);
			return attr == null ? getByteSize() * 8 : Convert.ToUInt64(attr.Value);
		}

		public ulong getByteSize()
		{
			var attr = getAttribute(DW_AT.byte_size);
			Attribute byteSize = getAttribute(DW_AT.byte_size);
			return byteSize == null ? 0 : Convert.ToUInt64(attr.Value);
		}

		public uint getBitOffset()
		{
			var attr = getAttribute(DW_AT.bit_offset);
			return attr == null ? 0 : Convert.ToUInt32(attr.Value);
		}

    /// <summary>
    /// A ulong value is looked up as a type-unit signature. On a hit, the id becomes the RefId of
    /// that unit's first root entry, and entries is switched to the type-unit dictionary through
    /// ref so the caller sees which table the result came from. On a miss, the id stays -1. Any
    /// other value is converted to a long offset into the caller's dictionary, and an unknown id
    /// returns null.
    /// </summary>
    internal AbbrevEntry getTypeRef(DWARFInfo dwf, ref IDictionary<long, AbbrevEntry> entries)
    {
      Attribute typeAttr = getAttribute(DW_AT.type);
      if (typeAttr == null)
        return null;
      long id = -1;
      switch (typeAttr.Value)
      {
        case ulong typeHashId:
          TypeUnitHeader tuh;
          if (dwf.typeUnitHeaderByTypeSig.TryGetValue(typeHashId, out tuh))
          {
            id = tuh.RootEntries[0].RefId;
            entries = dwf.abbrevEntryByOffsetTypes;
          }
          break;
        default:
          id = Convert.ToInt64(typeAttr.Value);
          break;
      }
      AbbrevEntry refTypeEntry;
      return !entries.TryGetValue(id, out refTypeEntry) ? null : refTypeEntry;
		}

		/// <summary>
		/// Inspects only the first opcode. DW_OP.addr reads AddressSize bytes after it in the
		/// unit's byte order. DW_OP.plus_uconst reads a ULEB128 after it, so bytes 0x23 0x10 yield
		/// 16. Empty input and every other opcode return ulong.MaxValue, which callers treat as no
		/// static address.
		/// </summary>
		protected internal static ulong decodeLocationExpression(byte[] data, CompilationUnitHeader cuh)
		{
			if (data.Length == 0)
				return ulong.MaxValue;
			switch ((DW_OP)data[0])
			{
				case DW_OP.addr:
					return (ulong)DWARFInfo.readValue(data, 1, cuh.AddressSize, cuh.ChangeEndianess);
				case DW_OP.plus_uconst:
					return DWARFInfo.readLEB128U(data, 1);
				case DW_OP.implicit_value:
					return ulong.MaxValue;
				case DW_OP.stack_value:
					return ulong.MaxValue;
				case DW_OP.const1u:
				case DW_OP.const1s:
				case DW_OP.const2u:
				case DW_OP.const2s:
				case DW_OP.const4u:
				case DW_OP.const4s:
				case DW_OP.const8u:
				case DW_OP.const8s:
				case DW_OP.constu:
				case DW_OP.consts:
					return ulong.MaxValue;
				default:
					return ulong.MaxValue;
			}
		}

		/// <summary>
		/// Begins at Parent, so the entry itself is never returned; the nearest ancestor of type T
		/// wins, and default (null) is returned if none matches.
		/// </summary>
		public T getParent<T>() where T : AbbrevEntry
		{
			for (AbbrevEntry parent = this.Parent; parent != null; parent = parent.Parent)
				if (parent is T ret)
					return ret;
			return default(T);
		}

		/// <summary>
		/// Falls back only to the specification entry's own list, one level deep; a chain of
		/// specifications is not followed further.
		/// </summary>
		public Attribute getAttribute(DW_AT tag)
		{
			Attribute attrval = Attributes.FirstOrDefault(x => x.Item1 == tag)?.Item2;
			if (attrval == null)
			{
				if (mSpecEntry == null)
					return null;
				Tuple<DW_AT, Attribute> attrval2 = mSpecEntry.Attributes.FirstOrDefault(x => x.Item1 == tag);
				if (attrval2 == null)
					return null;
				attrval = attrval2.Item2;
			}
			return attrval;
		}

		/// <summary>
		/// lo_user and GNU_push_tls_address share one value, so a cast byte of that value compares
		/// equal to both names.
		/// </summary>
		public enum DW_OP
		{
			addr = 0x03,
			deref = 0x06,
			const1u = 0x08,
			const1s = 0x09,
			const2u = 0x0a,
			const2s = 0x0b,
			const4u = 0x0c,
			const4s = 0x0d,
			const8u = 0x0e,
			const8s = 0x0f,
			constu = 0x10,
			consts = 0x11,
			dup = 0x12,
			drop = 0x13,
			over = 0x14,
			pick = 0x15,
			swap = 0x16,
			rot = 0x17,
			xderef = 0x18,
			abs = 0x19,
			and = 0x1a,
			div = 0x1b,
			minus = 0x1c,
			mod = 0x1d,
			mul = 0x1e,
			neg = 0x1f,
			not = 0x20,
			or = 0x21,
			plus = 0x22,
			plus_uconst = 0x23,
			shl = 0x24,
			shr = 0x25,
			shra = 0x26,
			xor = 0x27,
			bra = 0x28,
			eq = 0x29,
			ge = 0x2a,
			gt = 0x2b,
			le = 0x2c,
			lt = 0x2d,
			ne = 0x2e,
			skip = 0x2f,
			lit0 = 0x30,
			lit1 = 0x31,
			lit2 = 0x32,
			lit3 = 0x33,
			lit4 = 0x34,
			lit5 = 0x35,
			lit6 = 0x36,
			lit7 = 0x37,
			lit8 = 0x38,
			lit9 = 0x39,
			lit10 = 0x3a,
			lit11 = 0x3b,
			lit12 = 0x3c,
			lit13 = 0x3d,
			lit14 = 0x3e,
			lit15 = 0x3f,
			lit16 = 0x40,
			lit17 = 0x41,
			lit18 = 0x42,
			lit19 = 0x43,
			lit20 = 0x44,
			lit21 = 0x45,
			lit22 = 0x46,
			lit23 = 0x47,
			lit24 = 0x48,
			lit25 = 0x49,
			lit26 = 0x4a,
			lit27 = 0x4b,
			lit28 = 0x4c,
			lit29 = 0x4d,
			lit30 = 0x4e,
			lit31 = 0x4f,
			reg0 = 0x50,
			reg1 = 0x51,
			reg2 = 0x52,
			reg3 = 0x53,
			reg4 = 0x54,
			reg5 = 0x55,
			reg6 = 0x56,
			reg7 = 0x57,
			reg8 = 0x58,
			reg9 = 0x59,
			reg10 = 0x5a,
			reg11 = 0x5b,
			reg12 = 0x5c,
			reg13 = 0x5d,
			reg14 = 0x5e,
			reg15 = 0x5f,
			reg16 = 0x60,
			reg17 = 0x61,
			reg18 = 0x62,
			reg19 = 0x63,
			reg20 = 0x64,
			reg21 = 0x65,
			reg22 = 0x66,
			reg23 = 0x67,
			reg24 = 0x68,
			reg25 = 0x69,
			reg26 = 0x6a,
			reg27 = 0x6b,
			reg28 = 0x6c,
			reg29 = 0x6d,
			reg30 = 0x6e,
			reg31 = 0x6f,
			breg0 = 0x70,
			breg1 = 0x71,
			breg2 = 0x72,
			breg3 = 0x73,
			breg4 = 0x74,
			breg5 = 0x75,
			breg6 = 0x76,
			breg7 = 0x77,
			breg8 = 0x78,
			breg9 = 0x79,
			breg10 = 0x7a,
			breg11 = 0x7b,
			breg12 = 0x7c,
			breg13 = 0x7d,
			breg14 = 0x7e,
			breg15 = 0x7f,
			breg16 = 0x80,
			breg17 = 0x81,
			breg18 = 0x82,
			breg19 = 0x83,
			breg20 = 0x84,
			breg21 = 0x85,
			breg22 = 0x86,
			breg23 = 0x87,
			breg24 = 0x88,
			breg25 = 0x89,
			breg26 = 0x8a,
			breg27 = 0x8b,
			breg28 = 0x8c,
			breg29 = 0x8d,
			breg30 = 0x8e,
			breg31 = 0x8f,
			regx = 0x90,
			fbreg = 0x91,
			bregx = 0x92,
			piece = 0x93,
			deref_size = 0x94,
			xderef_size = 0x95,
			nop = 0x96,
			push_object_address = 0x97,
			call2 = 0x98,
			call4 = 0x99,
			call_ref = 0x9a,
			form_tls_address = 0x9b,
			call_frame_cfa = 0x9c,
			bit_piece = 0x9d,
			implicit_value = 0x9e,
			stack_value = 0x9f,
			lo_user = 0xe0,
			GNU_push_tls_address = 0xe0
		}
	}

	/// <summary>
	/// Root entry of a compilation unit, carrying its header so descendants can reach address size
	/// and endianness through RootEntry.UH.
	/// </summary>
	public sealed class AbbrevEntryCU : AbbrevEntry
	{
		private DW_LANG mLanguage;
		private string mProducer;
		public readonly CompilationUnitHeader UH;

    /// <summary>
    /// Zero doubles as "not yet read", so a unit with no language attribute, or a zero value,
    /// re-queries the attribute on each access.
    /// </summary>
    public DW_LANG Language
    {
      get
      {
        if (mLanguage == 0)
        {
          var attr = getAttribute(DW_AT.language);
          mLanguage = attr != null ? (DW_LANG)Convert.ToUInt32(attr.Value) : 0;
        }
        return mLanguage;
      }
    }

    /// <summary>
    /// An absent producer is cached as the empty string.
    /// </summary>
    public string Producer
    {
      get
      {
        if (mProducer == null)
        {
          var attr = getAttribute(DW_AT.producer);
          mProducer = attr != null ? Convert.ToString(attr.Value) : string.Empty;
        }
        return mProducer;
      }
    }

    internal AbbrevEntryCU(AbbrevEntry parent, long refId, AbbrevEntry src,
      IDictionary<long, AbbrevEntry> entries, CompilationUnitHeader uh)
      : base(parent, refId, src, entries)
    {
      this.UH = uh;
      // Needed because getParent skips the entry itself, so RootEntry on a unit would otherwise
      // find no compile-unit ancestor.
      this.mRootEntry = this;
    }
  }

	/// <summary>
	/// Common base for entries that have a location; the base Location is always 0 and
	/// AbbrevEntryVariable overrides it.
	/// </summary>
	public class AbbrevEntryVarBase : AbbrevEntry
	{
		public virtual ulong Location
		{
			get
			{
				return 0;
			}
		}

    internal AbbrevEntryVarBase(AbbrevEntry parent, long refId,
      AbbrevEntry src,
      IDictionary<long, AbbrevEntry> entries)
      :
      base(parent, refId, src, entries)
    {
    }
  }

  public sealed class AbbrevEntryArray : AbbrevEntry
  {

    /// <summary>
    /// Collects upper bounds of subrange children in child order, one per dimension, skipping
    /// subranges without an upper bound. Children with bounds 2 and 4 give [2, 4]; ret stays null,
    /// not empty, when none qualify.
    /// </summary>
    internal void getDimensions(out List<long> ret)
    {
      ret = null;
      foreach (AbbrevEntry child in this.Childs)
      {
        if (child.TAG == DW_TAG.subrange_type)
        {
          Attribute attr = child.getAttribute(DW_AT.upper_bound);
          if (attr != null)
          {
            if (ret == null)
              ret = new List<long>();
            ret.Add(Convert.ToInt64(attr.Value));
          }
        }
      }
    }

    internal AbbrevEntryArray(AbbrevEntry parent, long refId,
      AbbrevEntry src,
      IDictionary<long, AbbrevEntry> entries)
      :
      base(parent, refId, src, entries)
    {

    }
  }

  public sealed class AbbrevEntryVariable : AbbrevEntryVarBase
  {
    /// <summary>
    /// ulong.MaxValue marks an address not yet known; the constructor may preset it from the ELF
    /// symbol table.
    /// </summary>
    private ulong mAddr;

    /// <summary>
    /// Decoded lazily while the cached value is still ulong.MaxValue. data2, data4 and data8 are
    /// read as plain constants, and block or exprloc forms go through decodeLocationExpression
    /// using the root unit's header. An absent attribute or another form leaves the sentinel, so
    /// the lookup repeats on later accesses.
    /// </summary>
    public override ulong Location
    {
      get
      {
        if (this.mAddr == ulong.MaxValue)
        {
          Attribute attrloc = this.getAttribute(DW_AT.location);
          switch (attrloc?.FORM)
          {
            case DW_FORM.data2:
              this.mAddr = Convert.ToUInt16(attrloc.Value);
              break;
            case DW_FORM.data4:
              this.mAddr = Convert.ToUInt32(attrloc.Value);
              break;
            case DW_FORM.data8:
              this.mAddr = Convert.ToUInt64(attrloc.Value);
              break;
            case DW_FORM.exprloc:
            case DW_FORM.block1:
            case DW_FORM.block2:
            case DW_FORM.block4:
            case DW_FORM.block:
              this.mAddr = decodeLocationExpression((byte[])attrloc.Value, this.RootEntry.UH);
              break;
          }
        }
        return this.mAddr;
      }
    }

    /// <summary>
    /// The external flag value is unboxed as byte, so it must be stored as a boxed byte; a linkage
    /// name alone also counts as external.
    /// </summary>
    public bool IsExternal
    {
      get
      {
        var attrExtern = getAttribute(DW_AT.external);
        return (attrExtern != null && (byte)attrExtern.Value != 0) || getAttribute(DW_AT.linkage_name) != null;
      }
    }

    /// <summary>
    /// True once a location resolved to something other than the ulong.MaxValue sentinel.
    /// </summary>
    public bool IsSymbol
    {
      get { return this.Location != ulong.MaxValue; }
    }

    public bool IsExternalSymbol
    {
      get { return this.IsExternal && this.IsSymbol; }
    }

		internal AbbrevEntryVariable(AbbrevEntry parent, long refId,
			AbbrevEntry src,
			IDictionary<long, AbbrevEntry> entries, ELFFile elfFile)
			:
			base(parent, refId, src, entries)
		{
			this.mAddr = ulong.MaxValue;
			// Only when no location attribute exists, the variable's Name is looked up in the ELF
			// symbol table and the symbol value becomes the address. Name is read here, so the
			// name attribute must already be present on the copy or its specification.
			if (getAttribute(DW_AT.location) == null && elfFile.Symbols.TryGetValue(this.Name, out var symbol))
				this.mAddr = symbol.Symbol.Value;
		}

   
  }

  public sealed class AbbrevEntryMember : AbbrevEntryVarBase
  {

    /// <summary>
    /// Tries data_member_location first: a byte array is decoded as an expression and a constant as
    /// a byte offset, both scaled to bits, so byte offset 4 gives 32. Otherwise data_bit_offset is
    /// returned unscaled, and 0 if neither attribute exists.
    /// </summary>
    public long BitOffset
    {
      get
      {
        Attribute attrloc = getAttribute(DW_AT.data_member_location);
        if (attrloc != null)
        {
          var bytes = attrloc.Value as byte[];
          // http://dwarfstd.org/ShowIssue.php?issue=120604.2
          // there are 2 ways
          if (bytes != null)
          {
            // - exprloc attributes that evaluate to a single offset
            return 8 * (long)decodeLocationExpression(bytes, this.RootEntry.UH);
          }
          // - constant attributes that give a byte offset
          return Convert.ToInt32(attrloc.Value) * 8;
        }
        attrloc = getAttribute(DW_AT.data_bit_offset);
        if (attrloc != null)
          return Convert.ToInt32(attrloc.Value);
        return 0;
      }
    }

    internal AbbrevEntryMember(AbbrevEntry parent, long refId,
      AbbrevEntry src,
      IDictionary<long, AbbrevEntry> entries)
      :
      base(parent, refId, src, entries)
    {

    }
  }

  /// <summary>
  /// Fixed header fields of one compilation unit, plus the root entries that belong to it.
  /// </summary>
  public class CompilationUnitHeader
  {
    public readonly bool ChangeEndianess;
    public readonly bool Is64Bit;
    public readonly ulong Length;
    public readonly ushort Version;
    public readonly ulong Offset;
    public readonly byte AddressSize;
    public readonly IList<AbbrevEntry> RootEntries;

    /// <summary>
    /// Reads, in order, the unit length (readOffset also decides between the 32-bit and 64-bit
    /// format), a 2-byte version, an abbreviation offset of 4 or 8 bytes and a 1-byte address size.
    /// bytesDone counts only the bytes after the length field: 2+4+1 = 7 for the 32-bit format,
    /// 2+8+1 = 11 for 64-bit.
    /// </summary>
    internal CompilationUnitHeader(System.IO.BinaryReader br,
		   bool changeEndianess,
		   ref int bytesDone)
    {
      this.RootEntries = new List<AbbrevEntry>();
      this.ChangeEndianess = changeEndianess;
      bytesDone = 0;
      this.Length = (ulong)DWARFInfo.readOffset(br, changeEndianess, out this.Is64Bit);
      this.Version = (ushort)DWARFInfo.readValue(br, 2, changeEndianess);
      // Only version 0 is rejected here; higher versions are read with this same layout.
      if (this.Version < 1)
        throw new NotSupportedException(string.Format("Unsupported DWARF Version {0}", this.Version));
      bytesDone += 2;
      this.Offset = (ulong)DWARFInfo.readValue(br, this.Is64Bit ? 8 : 4, changeEndianess);
      bytesDone += this.Is64Bit ? 8 : 4;
      this.AddressSize = (byte)DWARFInfo.readValue(br, 1, changeEndianess);
      bytesDone += 1;
    }
  }
}
