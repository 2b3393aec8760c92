namespace C1.Win.C1Spell
{
    internal enum Phase : int
    {
        /// <summary>
        /// Stages are listed in order, ending with Done.
        /// </summary>
        Initial = 0, Loading, Parsing, Sorting, Matching, Ranking, Filtering, Merging, Finalizing, Done
    }
}
