/*
 * Runs the DorbeZo wizard helper's non-public static Main through reflection. It checks that the
 * CREATE_DATAOBJECTS_ASSEMBLY command writes a loadable assembly with a public manager type into a
 * fresh temporary folder, and that short argument lists write nothing.
 */
using System;
using System.IO;
using System.Reflection;
using Xunit;

namespace DorbeZo.Tests
{
	public class WizardHelperTests
	{
		static void RunMain(params string[] args)
		{
			// Main is loaded by assembly name and found by reflection because it is not public;
			// any exception it throws arrives wrapped in TargetInvocationException.
			Type helper = Assembly.Load("DorbeZo").GetType("DorbeZo.WizardHelper", true);
			helper.GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, new object[] { args });
		}

		static string NewFolder()
		{
			string dir = Path.Combine(Path.GetTempPath(), "dorbezo-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(dir);
			return dir;
		}

		[Fact]
		public void CreateDataObjectsAssemblyWritesLoadableAssemblyWithManagerType()
		{
			string dir = NewFolder();
			RunMain("CREATE_DATAOBJECTS_ASSEMBLY", "DemoObjects", dir);

			string file = Path.Combine(dir, "DemoObjects.dll");
			Assert.True(File.Exists(file));
			Type manager = Assembly.LoadFrom(file).GetType("C1DataObjectsAssemblyManager");
			Assert.NotNull(manager);
			Assert.True(manager.IsPublic);
		}

		[Fact]
		public void FewerThanThreeArgumentsWriteNothing()
		{
			RunMain("CREATE_DATAOBJECTS_ASSEMBLY", "Partial");
			RunMain();
			Assert.False(File.Exists(Path.Combine(Environment.CurrentDirectory, "Partial.dll")));
		}
	}
}
