' The test project reaches the SQL builders' Friend members (ToSql, Resolve) directly.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("GalvaVik.Tests")>
