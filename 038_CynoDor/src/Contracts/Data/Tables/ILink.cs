/*
 * Describes links between tables. LinkInfo holds public fields for two tables and their keys, a
 * LinkVerbindung kind, a LinkTyp string and a flag. IsSpatial classifies the kind, and Clone
 * copies every field into a new instance.
 */
using System;
using CynoDor.Contracts.Data;

namespace CynoDor.Contracts.Data.Tables
{
	[System.CLSCompliant(true)]
	public interface ILink
	{
		/// <summary>
		/// Flags enum with None as 0 and NoPrimaryKeyUpdate as 1, so values can be combined bitwise
		/// and tested with HasFlag.
		/// </summary>
		[Flags]
		public enum LinkTyp
		{
			None,

			/// <summary>
			/// Primärschlüsselspalte soll nicht aktualisiert werden
			/// </summary>
			NoPrimaryKeyUpdate = 1
		}

		/// <summary>
		/// Numbered 0 to 8 in declaration order, so Join (0) is what an unset field holds; the
		/// Description attributes carry display text.
		/// </summary>
		public enum LinkVerbindung : int
		{
			[System.ComponentModel.Description("=")]
			Join,

			[System.ComponentModel.Description("Mehrfachverküpfung")]
			Multijoin,

			[System.ComponentModel.Description("berührt/überlappt")]
			Intersects,

			[System.ComponentModel.Description("enthält")]
			Contains,

			[System.ComponentModel.Description("ist innerhalb")]
			Within,

			[System.ComponentModel.Description("CENTROIDWITHIN")]
			CentroidWithin,

			[System.ComponentModel.Description("CONTAINSCENTROID")]
			ContainsCentroid,

			[System.ComponentModel.Description("Basisverknüpfung")]
			Base,

			[System.ComponentModel.Description("überlappt")]
			Overlaps
		}

		public class LinkInfo
		{
			public int Id;
			public string VonTab;
			public string VonTabKey;
			public string NachTab;
			public string NachTabKey;
			public CynoDor.Contracts.Data.Tables.ILink.LinkVerbindung Verbindung;
			/// <summary>
			/// This field is a string, separate from the LinkTyp flags enum of the same name.
			/// </summary>
			public string LinkTyp;
			public bool KeineLoeschWeitergabe;

			public LinkInfo()
			{
			}

			public bool IsSpatial
			{
				get
				{
					bool functionReturnValue = false;
					// True for every kind except Join, Base and Multijoin. For example, a fresh
					// LinkInfo has Verbindung 0 (Join) and reports false, while Intersects gives
					// true.
					functionReturnValue = Verbindung != CynoDor.Contracts.Data.Tables.ILink.LinkVerbindung.Join & Verbindung != CynoDor.Contracts.Data.Tables.ILink.LinkVerbindung.Base & Verbindung != CynoDor.Contracts.Data.Tables.ILink.LinkVerbindung.Multijoin;
					return functionReturnValue;
				}
			}

			public CynoDor.Contracts.Data.Tables.ILink.LinkInfo Clone()
			{
				ILink.LinkInfo functionReturnValue = new ILink.LinkInfo();
				functionReturnValue.Id = Id;
				functionReturnValue.VonTab = VonTab;
				functionReturnValue.VonTabKey = VonTabKey;
				functionReturnValue.NachTab = NachTab;
				functionReturnValue.NachTabKey = NachTabKey;
				functionReturnValue.Verbindung = Verbindung;
				functionReturnValue.LinkTyp = LinkTyp;
				functionReturnValue.KeineLoeschWeitergabe = KeineLoeschWeitergabe;
				return functionReturnValue;
			}
		}  ////======  End Class
	}  ////======  End interface
}
