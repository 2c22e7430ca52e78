using System.Collections;

namespace Renmenex.Shop
{
    /// <summary>
    /// Typed list of shop categories (children of a Category, categories of a Product).
    /// </summary>
    public class Categories : CollectionBase
    {
        public Category this[int index]
        {
            get { return (Category)List[index]; }
            set { List[index] = value; }
        }

        public void Add(Category category)
        {
            List.Add(category);
        }
    }
}
