/*
 * Declares an empty class, with no members or behavior, in this namespace.
 */
namespace Basler.Communication.BinaryProtocol
{
    class NamespaceDoc
    {
    }
}
