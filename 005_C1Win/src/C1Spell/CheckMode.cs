namespace C1.Win.C1Spell
{
    internal enum CheckMode : int
    {
        /// <summary>
        /// Off is zero, so it is the default value.
        /// </summary>
        Off = 0, Fast, Full
    }
}
