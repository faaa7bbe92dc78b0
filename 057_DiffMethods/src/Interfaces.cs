/*
 * Declares a comparer factory, a reporter, and a resettable, stepwise comparer.
 */
using System;

internal interface IDiffFactory {

  IDiffComparer CreateComparer();
}

internal interface IDiffReporter {

  void Report();
}

internal interface IDiffComparer {

  Boolean HasNext();

  Object GetCurrent();

  void Reset();
}
