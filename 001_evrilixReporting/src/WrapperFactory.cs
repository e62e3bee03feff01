/*
 * Parameterless delegate that produces an IJsonWrapper on each call.
 */
namespace evrilix.Reporting
{
    internal delegate IJsonWrapper WrapperFactory();
}
