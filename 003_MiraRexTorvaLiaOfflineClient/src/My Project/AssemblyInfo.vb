' The program's name and version, which MainForm's questions and Info show. The name is the one of
' its window. The wildcard has the compiler set Build to the days since 1 January 2000, which Info
' reads as the build date ("Programmstand").
<Assembly: System.Reflection.AssemblyProduct("SF Buchungsplan Offline")>
<Assembly: System.Reflection.AssemblyVersion("1.0.*")>
