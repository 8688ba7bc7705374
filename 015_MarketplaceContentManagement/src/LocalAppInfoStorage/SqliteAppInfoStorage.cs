/*
 * Keeps a local record of installed marketplace products in a SQLite file named productInfo.sqlite
 * under AppDataPath. The constructor prepares the file: it creates the ProductInfo table when
 * absent and seeds a row for the client itself with product id "1". After that each public
 * operation opens its own short-lived connection, runs parameterised statements and closes it.
 * Stored rows are turned back into items through ProductTypeFactory, and UpsertProduct chooses
 * between AddProduct and UpdateProductVersion by counting rows that share the product id.
 */
using System;
using System.Data.SQLite;
using MarketplaceContentManagement.Interfaces;
using MarketplaceContentManagement.Models;

namespace MarketplaceContentManagement.LocalAppInfoStorage
{
    public class SqliteAppInfoStorage : ILocalAppInfoStorage
    {

        /// <summary>
        /// Table and column names are spliced into the SQL text, while values always go through
        /// parameters; the same constants also serve as reader keys, so renaming one changes the
        /// schema and no longer matches files created earlier.
        /// </summary>
        private const string _productInfoTableName = "ProductInfo";
        private const string _productId = "productId";
        private const string _productName = "name";
        private const string _productType = "productType";
        private const string _installationLocation = "installationLocation";
        private const string _mbxName = "mbxName";
        private const string _version = "version";
        
        public string AppDataPath { get; }

        /// <summary>
        /// An empty path puts the file in the working directory.
        /// </summary>
        private string _productInfoFileName => System.IO.Path.Combine(AppDataPath, "productInfo.sqlite");
        
        /// <summary>
        /// Order matters: the table must exist before ClientRecordExists counts rows in it. The
        /// seed row is inserted only when no row has id "1", so constructing again over the same
        /// file adds it just once.
        /// </summary>
        public SqliteAppInfoStorage(string appDataPath, string toolFolder)
        {
           AppDataPath = appDataPath;

            try
            {
                using (SQLiteConnection conn = OpenConnection(_productInfoFileName))
                {
                    if (!TableExists(conn, _productInfoTableName))
                    {
                        CreateProductInfoTable(conn);
                    }
                    
                    if (!ClientRecordExists(conn))
                    {
                        InsertDefaultClientRecord(conn, toolFolder);
                    }
                }
            }

            catch (Exception exception)
            {
                // Setup failures surface as TypeInitializationException; since
                // AppInfoStorageFactory assigns its cache only after construction succeeds, the
                // next access retries the whole setup.
                throw new TypeInitializationException("SqliteLoggingDataSource", exception.InnerException);
            }
        }
       
        private static SQLiteConnection OpenConnection(string dataSource)
        {

            // Version=3 selects the SQLite 3 format; by default the provider creates the file on
            // open if it does not exist yet.
            var connectionString = $"Data Source={dataSource};Version=3;MinPoolSize=1";
            var conn = new SQLiteConnection(connectionString);
            // The caller owns the returned open connection and disposes it through a using block.
            conn.Open();
            return conn;
        }

        private static bool TableExists(SQLiteConnection connection, string tableName)
        {
            // sqlite_master lists the schema's tables and other objects; the name is passed as a
            // parameter rather than spliced in.
            var commandString = "select name from sqlite_master where name=@tableName";

            using (var command = new SQLiteCommand(commandString, connection))
            {
                command.Parameters.Add(new SQLiteParameter("@tableName", tableName));
                // ExecuteScalar yields null when no row matches; the as cast with ?. and "is true"
                // turns that into false instead of throwing.
                return (command.ExecuteScalar() as string)?.Equals(tableName) is true;
            }
        }

        private static void CreateProductInfoTable(SQLiteConnection productInfoConn)
        {

            // Every column is text, version and type included; GetProductInformation parses them
            // back with new Version and Enum.Parse.
            string commandString = $"Create Table {_productInfoTableName} " +
                                   $"({_productId} VARCHAR(255), " +
                                   $"{_productName} VARCHAR(500), " +
                                   $"{_productType} VARCHAR(20), " +
                                   $"{_version} VARCHAR(100), " +
                                   $"{_installationLocation} VARCHAR(2000), " +
                                   $"{_mbxName} VARCHAR(500))";

            using (SQLiteCommand cmd = new SQLiteCommand(commandString, productInfoConn))
            {
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Seeds the row describing the marketplace client itself, stored as an Addin with the
        /// version from MarketplaceClientInfo.
        /// </summary>
        private static void InsertDefaultClientRecord(SQLiteConnection productInfoConn, string toolFolder)
        {
            string commandString = $"Insert into {_productInfoTableName} ";
            commandString += $" ({_productId}, {_productName}, {_version}, {_installationLocation}, {_mbxName}, {_productType}) ";
            commandString += " values  (@clientProductid, @clientProductName, @clientVersion, @clientInstallLoc, @clientMbxName, @clientProductType)";

            using (SQLiteCommand cmd = new SQLiteCommand(commandString, productInfoConn))
            {
                cmd.CommandText = commandString;
                cmd.Parameters.Clear();
                cmd.Parameters.Add(new SQLiteParameter("@clientProductid", "1"));
                cmd.Parameters.Add(new SQLiteParameter("@clientProductName", "Marketplace Client"));
                cmd.Parameters.Add(new SQLiteParameter("@clientVersion", MarketplaceClientInfo.ClientVersion));
                // toolFolder is joined without adding a separator, so it must end in a backslash:
                // "Tools\" gives "Tools\MarketplaceClient\".
                cmd.Parameters.Add(new SQLiteParameter("@clientInstallLoc", $"{toolFolder}MarketplaceClient\\"));
                cmd.Parameters.Add(new SQLiteParameter("@clientMbxName", "MarketplaceClient.mbx"));
                cmd.Parameters.Add(new SQLiteParameter("@clientProductType", ProductType.Addin.ToString()));
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Counts rows whose product id is "1"; SQLite returns count(*) as a 64-bit integer, hence
        /// the cast to long.
        /// </summary>
        public bool ClientRecordExists(SQLiteConnection productInfoConn)
        {
            var productInfoExists = false;
            var commandString = $"select count(*) from {_productInfoTableName} where {_productId} = @clientProductid";

            using (var cmd = new SQLiteCommand(commandString, productInfoConn))
            {
                cmd.Parameters.Add(new SQLiteParameter("@clientProductid", "1"));

                var count = (long) cmd.ExecuteScalar();
                productInfoExists = count > 0;
            }

            return productInfoExists;
        }

        /// <summary>
        /// Get info from info file
        /// </summary>
        /// <param name="productId"></param>
        /// <returns></returns>
        public IAppStoreItem GetProductInformation(string productId)
        {
            // Stays null when no row has the requested id.
            IAppStoreItem returnValue = null;

            try
            {
                using (SQLiteConnection conn = OpenConnection(_productInfoFileName))
                {

                    var commandString = $"select * from {_productInfoTableName} where {_productId} = @productId";
                    using (var cmd = new SQLiteCommand(commandString, conn))
                    {
                        cmd.Parameters.Add(new SQLiteParameter("@productId", productId));
                        using (var reader = cmd.ExecuteReader())
                        {
                            // If several rows share the id, each one overwrites returnValue and
                            // the last row read wins.
                            while (reader.Read())
                            {
                                // The stored type text must name a ProductType member exactly,
                                // otherwise Enum.Parse throws.
                                var prodType = (ProductType) Enum.Parse(typeof(ProductType), reader[_productType].ToString());
                                // The factory gives an item only for Addin; for any other stored
                                // type the property assignments below throw and the catch returns
                                // null, so only Addin rows can be read back.
                                returnValue = ProductTypeFactory.CreateAppStoreProduct(prodType, reader[_productId].ToString());
                                returnValue.Name = reader[_productName].ToString();
                                returnValue.InstallLocation = reader[_installationLocation].ToString();
                                returnValue.MbxName = reader[_mbxName].ToString();
                                returnValue.Version = new Version(reader[_version].ToString());
                            }
                        }
                    }
                }
            }
            catch (Exception)
            {
                // Every failure, from an unreadable file to a bad stored value, ends as null, so
                // callers cannot tell a missing product from an unreadable one.
                returnValue = null;
            }
            

            return returnValue;
        }

        public void UpsertProduct(IAppStoreItem product)
        {
            using (var conn = OpenConnection(_productInfoFileName))
            {
                //check to see if the product already exists
                var commandString = $"select count(*) from {_productInfoTableName} where {_productId} = @productId";
                var productCountCmd = new SQLiteCommand(commandString, conn);

                productCountCmd.Parameters.Add(new SQLiteParameter("@productId", product.AppStoreId));
                var value = productCountCmd.ExecuteScalar();

                // count(*) gives 0 when nothing matches; the DBNull check guards the conversion
                // all the same.
                int rowCount = (value != DBNull.Value) ? Convert.ToInt32(value) : 0;

                // An existing product only gets its version column rewritten; name, location, mbx
                // name and type keep their first stored values. Example: id "42" stored at 1.0 and
                // upserted at 1.3 ends with version "1.3" and nothing else changed.
                if (rowCount > 0)
                {
                    UpdateProductVersion(product.AppStoreId, product.Version.ToString());
                }
                else
                {
                    AddProduct(product);
                }
            }
        }

        /// <summary>
        /// Inserts without checking for an existing id, so a direct call for a stored id adds a
        /// second row, which GetProductInformation then resolves to the last row it reads.
        /// </summary>
        public void AddProduct(IAppStoreItem product)
        {
            using (var conn = OpenConnection(_productInfoFileName))
            {
                // insert new product info
                var commandString = $"insert into {_productInfoTableName} ({_productId}, {_productName}, {_version}, {_installationLocation}, {_mbxName}, {_productType}) " +
                                    " values (@productid, @productName, @version, @installFolder, @mbxName, @productType)";
                using (var cmd = new SQLiteCommand(commandString, conn))
                {
                    cmd.Parameters.Add(new SQLiteParameter("@productid", product.AppStoreId));
                    cmd.Parameters.Add(new SQLiteParameter("@productName", product.Name));
                    // Version must be set on the item; its ToString text is what
                    // GetProductInformation later parses.
                    cmd.Parameters.Add(new SQLiteParameter("@version", product.Version.ToString()));
                    cmd.Parameters.Add(new SQLiteParameter("@installFolder", product.InstallLocation));
                    cmd.Parameters.Add(new SQLiteParameter("@mbxName", product.MbxName));
                    // The type is saved by enum name, the form Enum.Parse expects when reading it
                    // back.
                    cmd.Parameters.Add(new SQLiteParameter("@productType", Enum.GetName(typeof(ProductType), product.Type)));
                

                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Changes only the version column; when no row matches, nothing is updated and no error is
        /// raised.
        /// </summary>
        public void UpdateProductVersion(string productId, string newVersionNumber)
        {
            using (var conn = OpenConnection(_productInfoFileName))
            {
                // update the product version
                var commandString =
                    $"update {_productInfoTableName} set {_version} = @version where {_productId} = @productId";
                using (var cmd = new SQLiteCommand(commandString, conn))
                {
                    cmd.Parameters.Add(new SQLiteParameter("@productId", productId));
                    cmd.Parameters.Add(new SQLiteParameter("@version", newVersionNumber));
                    cmd.ExecuteNonQuery();
                }
            }
        }
    }
}
