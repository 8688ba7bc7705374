// Stand-in for the MapInfo Marketplace web store, started alone: serves a store folder (see StoreServer) on 127.0.0.1.
// Point MarketplaceContentManagement.dll.config's repositorySection domain at the address printed.
using System;

namespace MarketplaceStore
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length == 0)
            {
                Console.WriteLine("MarketplaceStore.exe <store folder> [port]");
                return 1;
            }
            using (var store = new StoreServer(args[0], args.Length > 1 ? int.Parse(args[1]) : 0))
            {
                Console.WriteLine($"Marketplace store at {store.BaseAddress} (Enter stops it)");
                Console.ReadLine();
            }
            return 0;
        }
    }
}
