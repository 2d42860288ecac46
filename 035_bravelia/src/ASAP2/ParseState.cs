namespace bravelia.ASAP2
{
    /// <summary>
    /// State of the A2L tokenizer: between tokens, in a token, in a string literal (or right after
    /// its closing quote, where a second quote continues it), in a line or block comment.
    /// </summary>
    internal enum ParseState
    {
        Idle,
        Token,
        StringLiteral,
        StringEnd,
        LineComment,
        BlockComment
    }
}
