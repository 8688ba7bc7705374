/*
 * Holds the add-in's shared Globals instance: Info is null until Init runs, and each Init call
 * replaces it with a new instance.
 */
using CynoDor.Project.Management.Shared;
using MapInfo.Types;


namespace CynoDor.AddIn
{
	class Globals : CynoDor.Project.Management.Shared.Globals
    {
        #region Singleton
		public static Globals Info { get; private set; }

		public static void Init(IMapInfoPro miPro, IMapBasicApplication mbApplication)
        {
			Info = new Globals(miPro, mbApplication);
        }

        private Globals(IMapInfoPro miPro, IMapBasicApplication mbApplication) : base(miPro, mbApplication)
		{
        }
        #endregion



    }
}
