using System;

namespace belnetor.GeplanteAufgaben.Extensibility {
	/// <summary>
	/// Attribut für Markierung des Jobtypes (Prozesses) welcher im Pool der geplanten Prozesse der Cockpitanwendung gelistet wird.
	/// </summary>
	[AttributeUsage(AttributeTargets.Class)]
	public partial class TaskHandlerArtibute : Attribute {
		/// <summary>
		/// Abruflistung
		/// </summary>
		public bool Queryable { get; set; }
		/// <summary>
		/// Technische Bezeichnung
		/// </summary>
		public string Name { get; set; }
		/// <summary>
		/// Nutzerfreundlicher Name
		/// </summary>
		public string UserFriendlyName { get; set; }
		/// <summary>
		/// Beschreibung des Prozesses
		/// </summary>
		public string Description { get; set; }

		/// <summary>
		/// Name is stored but not read when listing; the listing key comes from the assembly and
		/// type name.
		/// </summary>
		public TaskHandlerArtibute(bool isQueryable, string name, string userFriendlyName, string description = null) {
			this.Queryable = isQueryable;
			this.Name = name;
			this.UserFriendlyName = userFriendlyName;
			this.Description = description;
		}
	}

}
