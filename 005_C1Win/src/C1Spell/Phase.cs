namespace C1.Win.C1Spell
{
    internal enum Phase : int
    {
        /// <summary>
        /// Stages are listed in order, ending with Done.
        /// </summary>
        Initial = 0, Loading, Parsing, Sorting, Matching, Ranking, Filtering, Merging, Finalizing, Done,
        /// <summary>
        /// The value type that DataFile reads or writes.
        /// </summary>
        p_bool, p_int, p_long, p_short, p_float, p_double, p_byte, p_char, p_bytes, p_chars
    }
}
