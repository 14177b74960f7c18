' The designer's version, the one its library states (GalvaVik.Designer.dll): Help > About shows it.
<Assembly: System.Reflection.AssemblyVersion("11.1.0.0")>
