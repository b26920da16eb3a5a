' The program's version, which MainForm's Info shows. The wildcard has the compiler set Build to the days
' since 1 January 2000, which Info reads as the build date ("Programmstand").
<Assembly: System.Reflection.AssemblyVersion("1.0.*")>
