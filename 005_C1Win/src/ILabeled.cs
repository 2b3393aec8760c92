/*
 * Declares a contract whose one method returns a string label.
 */
namespace C1.Win
{
    internal interface ILabeled
    {
        string GetLabel();
    }
}
