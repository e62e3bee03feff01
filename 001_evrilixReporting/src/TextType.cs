/*
 * Text kinds, numbered from one: complete plain text, partial plain text, or an RTF stream.
 */
namespace evrilix.Reporting
{
    public enum TextType
    {
        CompletePlainText = 1,
        PartialPlainText = 2,
        RtfStream = 3,
    }
}
