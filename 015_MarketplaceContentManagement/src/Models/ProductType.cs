/*
 * Product kinds, saved by name in the local product table.
 */
namespace MarketplaceContentManagement.Models
{
    public enum ProductType{ Addin, Template, Font, Symbol, Other}
}
