<Assembly: System.Reflection.AssemblyTitle("NimbusOBJLoader")>
