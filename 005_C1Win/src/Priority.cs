/*
 * Defines eight ordered levels, numbered from Lowest at zero to Highest at seven.
 */
using System.Resources;
using C1.Win;
using C1.Win.C1Thesaurus;

namespace C1.Win
{
    internal enum Priority : int
    {
        Lowest = 0, VeryLow, Low, BelowNormal, Normal, AboveNormal, High, Highest
    }
}
