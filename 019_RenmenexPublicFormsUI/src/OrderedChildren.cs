/*
 * A container control whose children render in the order chosen for each instance: declaration
 * order, reversed, shuffled, or by a list of names. Order is kept in view state. The name list
 * lives only in a field, so it must be set before rendering. Without the list, user-defined mode
 * falls back to declaration order.
 */
using System;

namespace Renmenex.PublicForms.UI
{
	using System.Web.UI;

	public enum RenderOrder
	{
		UserDefined,
		Normal,
		Reverse,
		Random
	}

	public class OrderedChildren : Control
	{
		private System.Collections.Generic.List<string> _OrderedControlName;

		public RenderOrder Order
		{
			get
			{
				var value = this.ViewState["Order"];
				if(value == null)
				{
					return RenderOrder.Normal;
				}
				return (RenderOrder) value;
			}
			set
			{
				this.ViewState["Order"] = value;
			}
		}

		public System.Collections.Generic.List<string> OrderedControlName
		{
			set
			{
				_OrderedControlName = value;
			}
		}

		protected override void RenderChildren(HtmlTextWriter writer)
		{
			switch(this.Order)
			{
				case RenderOrder.UserDefined:
					RenderUserDefined(writer);
					break;
				case RenderOrder.Normal:
					base.RenderChildren(writer);
					break;
				case RenderOrder.Reverse:
					RenderReverse(writer);
					break;
				case RenderOrder.Random:
					RenderRandom(writer);
					break;
			}
		}

		private void RenderUserDefined(HtmlTextWriter writer)
		{
			if(_OrderedControlName != null) {
				foreach (var oName in _OrderedControlName) {
					// Names that match no control are skipped. Children missing from the list are
					// not rendered, and a name listed twice renders twice.
					System.Web.UI.Control c = this.FindControl(oName);
					if (c != null) c.RenderControl(writer);
				}
			}
			else {
				base.RenderChildren(writer); //normale Reihenfolge
			}
		}

		private void RenderRandom(HtmlTextWriter writer)
		{
			// The copy lets picked children be removed without touching Controls. Each pass draws
			// one of the remaining children, so every child renders exactly once.
			var tmp = new System.Collections.ArrayList(this.Controls);
			var r = new Random();
			while(tmp.Count > 0)
			{
				var idx = r.Next(0, tmp.Count);
				Control c = (Control) tmp[idx];
				c.RenderControl(writer);
				tmp.Remove(c);
			}
		}

		private void RenderReverse(HtmlTextWriter writer)
		{
			for(int i = this.Controls.Count - 1; !(i < 0); i--)
			{
				this.Controls[i].RenderControl(writer);
			}
		}
	}
}
