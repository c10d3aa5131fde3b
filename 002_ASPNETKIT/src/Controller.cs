/*
 * Loads data into the session and hands control to the matching page for ordering, shipping,
 * billing and stock work. Each action creates a fresh StockManager or OrderManager, reads or
 * changes data through it, stores results under fixed session keys ("Products", "Employees",
 * "Customers", "Orders", "Stocks", "OrderID"), then transfers or redirects. Confirming an order
 * goes through the private Order step, which saves the order and then lowers stock per detail row.
 */
using System;
using System.Web;
namespace ASP.NET.KIT
{
    public class Controller
    {
        public void GoOrder()
        {
            HttpContext current = HttpContext.Current;
            StockManager stockManager = new StockManager();
            // Session.Add replaces any earlier value under the same key, so each visit refreshes
            // these lists.
            current.Session.Add("Products", stockManager.GetProducts());
            current.Session.Add("Employees", Employees.GetEmployees());
            current.Session.Add("Customers", Customers.GetCustomers());
            // Server.Transfer runs the target page within this request and ends it, so nothing
            // after the transfer runs.
            current.Server.Transfer("OrderForm.aspx");
        }
        /// <summary>
        /// Shared by Shipping and Billing, so both pages read the same "Orders" list.
        /// </summary>
        private void ManageOrders()
        {
            OrderManager orderManager = new OrderManager();
            HttpContext.Current.Session.Add("Orders", orderManager.GetOrderList());
        }
        public void Shipping()
        {
            this.ManageOrders();
            HttpContext.Current.Server.Transfer("ShippingForm.aspx");
        }
        public void Billing()
        {
            this.ManageOrders();
            HttpContext.Current.Server.Transfer("BillingForm.aspx");
        }
        public void ManageStocks()
        {
            HttpContext current = HttpContext.Current;
            StockManager stockManager = new StockManager();
            current.Session.Add("Stocks", stockManager.GetProducts());
            current.Server.Transfer("StockForm.aspx");
        }
        /// <summary>
        /// Order passes negative counts here to lower stock.
        /// </summary>
        public void StockAdd(int ProductID, int Count)
        {
            StockManager stockManager = new StockManager();
            stockManager.AddStock(ProductID, Count);
        }
        public void StockSet(int ProductID, int Count)
        {
            StockManager stockManager = new StockManager();
            stockManager.SetStock(ProductID, Count);
            // Unlike StockAdd, this refreshes "Stocks" so the stock page shows the new value.
            HttpContext.Current.Session.Add("Stocks", stockManager.GetProducts());
        }
        public void OrderIE(Orders Orders_)
        {
            this.Order(Orders_);
            HttpContext current = HttpContext.Current;
            StockManager stockManager = new StockManager();
            current.Session.Add("Products", stockManager.GetProducts());
            // Redirect makes the browser request the order page anew, showing the refreshed
            // product stock.
            current.Response.Redirect("OrderForm.aspx");
        }
        /// <summary>
        /// Same as OrderIE except that navigation is left to the caller.
        /// </summary>
        public void OrderMobile(Orders Orders_)
        {
            this.Order(Orders_);
            StockManager stockManager = new StockManager();
            HttpContext.Current.Session.Add("Products", stockManager.GetProducts());
        }
        private void Order(Orders Orders_)
        {
            OrderManager orderManager = new OrderManager();
            orderManager.OrderConfirm(Orders_);
            foreach (Orders.Order_DetailsRow detail in Orders_.Order_Details.Rows)
            {
                // Quantity 3 becomes StockAdd(id, -3); checked makes an overflowing negation throw
                // instead of wrapping.
                this.StockAdd(detail.ProductID, checked(-detail.Quantity));
            }
            // Dropping "Orders" means the next Shipping or Billing call reloads the list.
            HttpContext.Current.Session.Remove("Orders");
        }
        public void Ship(Guid OrderID)
        {
            OrderManager orderManager = new OrderManager();
            orderManager.Ship(OrderID);
            HttpContext current = HttpContext.Current;
            // The view page reads this key to know which order was handled.
            current.Session.Add("OrderID", OrderID);
            current.Server.Transfer("ShipView.aspx");
        }
        public void Bill(Guid OrderID)
        {
            OrderManager orderManager = new OrderManager();
            orderManager.Bill(OrderID);
            HttpContext current = HttpContext.Current;
            current.Session.Add("OrderID", OrderID);
            current.Server.Transfer("BillView.aspx");
        }
    }
}
