/// <summary>
/// Holds no members, like DisplayClass: Start creates it and nothing reads it.
/// </summary>
class ParserClass
{
}
