/*
 * Run with "CREATE_DATAOBJECTS_ASSEMBLY", a name and a directory, it writes a DLL of that name
 * into that directory holding one empty public type; other or missing arguments make it return
 * without doing anything.
 */
using System;
using System.Reflection;
using System.Reflection.Emit;
using System.Threading;

namespace DorbeZo
{
	internal class WizardHelper
	{
		[STAThread]
		static void Main(string[] args)
		{

			if ( args == null )
				return;
			if ( args.Length < 1 )
				return;

			switch ( args[ 0 ] )
			{
				case "CREATE_DATAOBJECTS_ASSEMBLY":
					{
						if ( args.Length < 3 )
							return;

						AssemblyName assemblyNameObj = new AssemblyName();
						assemblyNameObj.Name = args[1];
						String path = args[2];
						string moduleName = assemblyNameObj.Name + ".dll";

						// Save access lets the built assembly be written to the given directory
						// instead of only being run in memory.
						AssemblyBuilder dynamicAssemblyBuilder = Thread.GetDomain().DefineDynamicAssembly( assemblyNameObj, AssemblyBuilderAccess.Save, path );
						ModuleBuilder dynamicModuleBuilder = dynamicAssemblyBuilder.DefineDynamicModule( assemblyNameObj.Name, moduleName );
						TypeBuilder dynamicTypeBuilder = dynamicModuleBuilder.DefineType( "C1DataObjectsAssemblyManager", TypeAttributes.Public );
						// The type is completed before the assembly is saved.
						dynamicTypeBuilder.CreateType();
						dynamicAssemblyBuilder.Save( moduleName );
					}
					break;
			}
		}
	}
}
