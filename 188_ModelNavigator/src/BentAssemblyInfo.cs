[assembly: System.Reflection.AssemblyVersion("2025.8.29.0")]
