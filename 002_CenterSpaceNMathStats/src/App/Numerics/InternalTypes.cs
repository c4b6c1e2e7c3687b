using System;
using System.Collections;

namespace App.Numerics
{

  /// <summary>
  /// Three-way switch setting.
  /// </summary>
  internal enum DisplayMode
  {
    Off,
    On,
    Auto
  }

  /// <summary>
  /// Enumerator over page records that also exposes the current position.
  /// </summary>
  internal interface IRecordCursor : IEnumerator
  {
    int Index { get; }

    PageRecord Record { get; }
  }

  /// <summary>
  /// Progress of a load operation.
  /// </summary>
  internal enum LoadState
  {
    /// <summary>
    /// Idle is 0, the default for an unassigned LoadState.
    /// </summary>
    Idle,
    Loading,
    Loaded,
    Failed
  }

  /// <summary>
  /// The eight compass directions.
  /// </summary>
  internal enum Direction8
  {
    /// <summary>
    /// Members run clockwise from North with implicit values 0 to 7, so each step is 45 degrees;
    /// East is 2 and reordering changes every value.
    /// </summary>
    North,
    NorthEast,
    East,
    SouthEast,
    South,
    SouthWest,
    West,
    NorthWest
  }

}
