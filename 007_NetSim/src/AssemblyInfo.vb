' The program's identity, read through My.Application.Info: the version on the splash screen, in
' About and in the release-notes check (Settings.ApplicationVersion starts at "9.1", the version
' before), the company in About. The shared data folder is named after the major version, as the
' updater and the script recorder name it ("Selnero NetSim 10").
<Assembly: System.Reflection.AssemblyTitle("NetSim")>
<Assembly: System.Reflection.AssemblyProduct("Selnero NetSim")>
<Assembly: System.Reflection.AssemblyCompany("Selnero Software")>
<Assembly: System.Reflection.AssemblyVersion("10.0.0.0")>
<Assembly: System.Reflection.AssemblyFileVersion("10.0.0.0")>
