// Stand-in for the library's hidden numbered string table (App.Numerics.Messages): it returns a
// neutral text for each id and reproduces none of the original texts.
using System;

namespace App.Numerics
{
  /// <summary>
  /// The library's numbered string table. Its texts are hidden in the original build and are
  /// not reproduced: every id gives the neutral text "message " followed by the id.
  /// </summary>
  /// <remarks>
  /// Some ids are not messages but separators, delimiters and patterns (StringSequence,
  /// DataMatrix); that behaviour runs on the neutral text as well.
  /// </remarks>
  internal class Messages
  {
    internal static string GetString( int id )
    {
      return "message " + id;
    }
  }
}
