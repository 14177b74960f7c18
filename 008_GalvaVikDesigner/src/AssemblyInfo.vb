' The designer's version (SharedUtils.GetVersion reads it): the one MigrationUtils' last step brings an application up to.
<Assembly: System.Reflection.AssemblyVersion("11.1.0.0")>
