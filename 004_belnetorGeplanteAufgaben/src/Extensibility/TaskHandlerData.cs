/*
 * Finds the available task handlers and describes them. Assemblies named like
 * "*GeplanteAufgaben*.dll" are loaded from the registry paths plus this assembly's own folder.
 * Every type carrying TaskHandlerArtibute becomes a TaskHandlerItem holding its assembly-qualified
 * key, friendly name and description. TaskExecutionProgressReport carries a task's step count and
 * message to IProgress listeners.
 */
using belnetor.Shared.Tools;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace belnetor.GeplanteAufgaben.Extensibility {
	public class TaskHandlerData {

		private static readonly NLog.Logger _logger = NLog.LogManager.GetCurrentClassLogger();

		/// <summary>
		/// Durchsucht in den Basisverzeichnissen die mit dem CustomTool-Attribut markierten KlassenTypen.
		/// </summary>
		/// <returns></returns>
		private static IEnumerable<Type> GetTaskHandlers(IEnumerable<string> locations) {
			List<Type> extensions = new List<Type>();
			foreach (string rootPath in locations)
			{
				_logger.Info("search location: " + rootPath);

				// Only files matching this pattern in each folder are considered.
				IEnumerable<Assembly> assemblies = ReflectionHelper.GetAssemblies(rootPath, "*GeplanteAufgaben*.dll");

				foreach (Assembly assembly in assemblies)
				{
					_logger.Info("search assembly: " + assembly.CodeBase);
					// Every assembly is scanned fully; types are appended in folder order, then
					// assembly order.
					extensions.AddRange(assembly.GetTypes().Where(t => t.GetCustomAttribute<TaskHandlerArtibute>() != null));
				}
			}

			return extensions;
		}

		public static List<TaskHandlerItem> GetAvailableHandlers()
		{
			///User-Path
			List<String> locations = RegistryHelper.GetOlPaths();

			///Korrektur: Arbeitspfad Dll's
			string basePath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
			// The program's own folder is searched after all registry paths.
			locations.Add(basePath);

			IEnumerable<Type> types = TaskHandlerData.GetTaskHandlers(locations.ToArray());
			List<TaskHandlerItem> list = new List<TaskHandlerItem>();

			foreach (Type t in types) {
				// The attribute is read again with inherited attributes included; types without it
				// are skipped.
				TaskHandlerArtibute attribute = t.GetCustomAttributes(typeof(TaskHandlerArtibute), true).FirstOrDefault() as TaskHandlerArtibute;
				if (attribute == null)
					continue;

				// The key is assembly name, comma, full type name, e.g. "belnetor.GeplanteAufgaben,
				// belnetor.GeplanteAufgaben.Jobs.EmailSenderJob". The same type found in two folders
				// is listed twice.
				string taskHandlerKey = t.Assembly.GetName().Name + ", " + t.FullName;
				// Only UserFriendlyName and Description are copied; the attribute's Name and
				// Queryable are not used here.
				list.Add(new TaskHandlerItem() { Handler = taskHandlerKey, Name = attribute.UserFriendlyName, Description = attribute.Description});
			}

			return list;
		}
	}

	public class TaskHandlerItem {
		public string Handler { get; set; }
		public string Name { get; set; }
		public string Description { get; set; }
	}

	public class TaskExecutionProgressReport {

		public int Step;
		public int Steps;

		public TaskExecutionProgressReport(Task task, string message, int steps, int step = 0) {
			this.Step = step;
			this.Message = message;
			this.Steps = steps;
			// A report without a task is rejected with ArgumentNullException.
			this.Task = task ?? throw new ArgumentNullException("Task");
		}

		public void Increment() {
			// The step stops only at exact equality: with Steps 3, Increment moves Step 2 to 3 and
			// leaves 3 as it is.
			if (this.Step == this.Steps)
				return;

			this.Step++;
		}
		
		public Task Task { get; }

		public string Message { get; }
	}
}
