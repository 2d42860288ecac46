namespace bravelia.MDF.V4
{
    /// <summary>
    /// Hands a data container the reader that collects its uncompressed DZ/DT data.
    /// </summary>
    internal interface IExpander
    {
        MDFReader4 createUncompressor();
    }
}
