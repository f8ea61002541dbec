' The part's tests (tests/BririRix.Tests) reach its managers and definition classes.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("BririRix.Tests")>
