namespace bravelia.ASAP2
{
    public sealed class A2LTRANSFORMER_IN_OBJECTS : A2LREFERENCE
    {
        /// <summary>
        /// Only the parameterless constructor assigns Type here; the start-line constructor does
        /// not.
        /// </summary>
        public A2LTRANSFORMER_IN_OBJECTS() : base() { Type = A2LType.TRANSFORMER_IN_OBJECTS; }
        internal A2LTRANSFORMER_IN_OBJECTS(int startLine) : base(startLine) { }
    }

    public sealed class A2LTRANSFORMER_OUT_OBJECTS : A2LREFERENCE
    {
        public A2LTRANSFORMER_OUT_OBJECTS() : base() { Type = A2LType.TRANSFORMER_OUT_OBJECTS; }
        internal A2LTRANSFORMER_OUT_OBJECTS(int startLine) : base(startLine) { }
    }
}
