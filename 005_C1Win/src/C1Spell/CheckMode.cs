namespace C1.Win.C1Spell
{
    internal enum CheckMode : int
    {
        /// <summary>
        /// Off is zero, so it is the default value.
        /// </summary>
        Off = 0, Fast, Full,
        /// <summary>
        /// Results of DataFile.Open; the thesaurus names the two failures CanNotFindFile and
        /// CanNotOpenFile.
        /// </summary>
        OK, NOT_EXISTS, PERMISSION_DENIED,
        CanNotFindFile = NOT_EXISTS, CanNotOpenFile = PERMISSION_DENIED
    }
}
