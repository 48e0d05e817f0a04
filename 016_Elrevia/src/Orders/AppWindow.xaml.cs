/*
 * Main window of the order editor. Every file command first passes CanCloseDocument, which offers
 * to save a modified list, and saving goes through DoSave or DoSaveAs, which write the shared
 * OrderList and change the document name only on success. Editing an order runs a chain of
 * storyboards whose completion handlers start the next phase, flipping the list into an edit form
 * and back. UpdateCoordinates keeps the 3-D mesh and camera matched to the rotated control's
 * on-screen rectangle whenever either element resizes.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Media.Media3D;
using Microsoft.Win32;

namespace Orders
{
	public partial class AppWindow : Window
	{
		public AppWindow()
		{
			InitializeComponent();
			// The list is emptied before the name is set to "Untitled", which DoSave treats as
			// having no target file yet.
			Orders.NewList();
			CurApplication.DocumentFileName = "Untitled";
		}
		public App CurApplication
		{
			get	{ return ((App)App.Current); }
		}
		public OrderList Orders
		{
			get	{ return CurApplication.Orders; }
		}

		/// <summary>
		/// Returns true only if the data was written, and CanCloseDocument relies on that to keep
		/// the window open after a failed save.
		/// </summary>
		bool DoSave()
		{
			string FileName = CurApplication.DocumentFileName;
			// A null or empty name, or the "Untitled" of a new document, means no target file yet,
			// so saving falls through to the Save As dialog.
			if (FileName == null)
				FileName = "";
				
			if (FileName == "" || FileName == "Untitled")
				return DoSaveAs();
				
			if (Orders.SaveToFile(FileName))
				return true;
			
			MessageBox.Show("Unable to save the file");
			return false;
			
		}
		/// <summary>
		/// Returns false both when the dialog is cancelled and when writing fails, and in either
		/// case the old document name is kept.
		/// </summary>
		bool DoSaveAs()
		{
			SaveFileDialog dlg = new SaveFileDialog();
			dlg.DefaultExt = ".tbl";
			dlg.Filter = "Tables (*.tbl)|*.tbl|All files|*.*";
			dlg.FileName = CurApplication.DocumentFileName;
			
			bool SuccessfulSave = false;
			
			if (dlg.ShowDialog() == true)
			{
				string FileName = dlg.FileName;
				if (Orders.SaveToFile(FileName))
				{
					CurApplication.DocumentFileName = FileName;
					SuccessfulSave = true;
				}
				else
				{
					MessageBox.Show("Unable to save this file.");
				}
			}
			return SuccessfulSave;
		}
		/// <summary>
		/// On Yes the answer is the result of the save, so a cancelled or failed save keeps the
		/// document open. On No it returns true and the changes are dropped.
		/// </summary>
		bool CanCloseDocument()
		{
			if (Orders.Modified)
			{
				MessageBoxResult Answer = MessageBox.Show("The current document has been modified. Do you want to save it?", "OrdersDemo", MessageBoxButton.YesNoCancel);
				if (Answer == MessageBoxResult.Cancel)
					return false;
				if (Answer == MessageBoxResult.Yes)
					return DoSave();
			}
			return true;
		}
		private void OnFileNew(object sender, RoutedEventArgs args)
		{
			if (CanCloseDocument())
			{
				Orders.NewList();
				CurApplication.DocumentFileName = "Untitled";
			}
		}

		public void OnFileOpen(object sender, RoutedEventArgs args)
		{
			if (CanCloseDocument())
			{
				OpenFileDialog dlg = new OpenFileDialog();
				dlg.DefaultExt = ".tbl";
				dlg.Filter = "Tables (*.tbl)|*.tbl|All files|*.*";
				
				if (dlg.ShowDialog() == true)
				{
					string FileName = dlg.FileName;
					// The document name is changed only when the load succeeds.
					if (Orders.LoadFromFile(FileName))
						CurApplication.DocumentFileName = FileName;
					else
						MessageBox.Show("Unable to open this file.");
				}
			}
		}

		public void OnFileSave(object sender, RoutedEventArgs args)
		{
			DoSave();
		}
		private void OnFileSaveAs(object sender, RoutedEventArgs args)
		{
			DoSaveAs();
		}

		private void OnAppWindowClosing(object sender, System.ComponentModel.CancelEventArgs args)
		{
			// Cancelling the close event keeps the window open when the user cancels or the save
			// fails.
			args.Cancel = !CanCloseDocument();
		}

		// -- ANIMATION -------------
		
		protected void UpdateCoordinates()
		{
			// Updates the coordinates of the 3-d editor
			// -----------------------------------------
			GeneralTransform transform = RotatedControl.TransformToAncestor(rootGrid);
			Point topLeft = transform.Transform(new Point(0, 0));
			Point bottomRight = transform.Transform(new Point(RotatedControl.ActualWidth, RotatedControl.ActualHeight));
			// Screen y grows downward but 3-D y grows upward, so y is flipped against the grid
			// height, and x is shifted by half of bottomRight.X so the quad is centred on camera x
			// 0. For example, with grid height 400 and corners (20,50) and (220,350), this gives
			// left -90, right 110, top 350 and bottom 50.
			double left   = topLeft.X     - bottomRight.X / 2.0;
			double right  = bottomRight.X - bottomRight.X / 2.0;
			double top    = rootGrid.ActualHeight - topLeft.Y;
			double bottom = rootGrid.ActualHeight - bottomRight.Y;

			// The corners are set counterclockwise, starting bottom-left.
			listBoxMesh.Positions[0] = new Point3D(left,  bottom, 0);
			listBoxMesh.Positions[1] = new Point3D(right, bottom, 0);
			listBoxMesh.Positions[2] = new Point3D(right, top, 0);
			listBoxMesh.Positions[3] = new Point3D(left,  top, 0);
			
			// FieldOfView is the horizontal angle in degrees, so the visible width at distance d
			// is 2·d·tan(fov/2). Solving for a width of bottomRight.X makes one 3-D unit equal one
			// pixel. With width 220 and a 45° view, d ≈ 265.6, near ≈ 26.6 and far ≈ 465.6.
			Camera.Position = new Point3D(0, rootGrid.ActualHeight / 2.0,
				bottomRight.X / Math.Tan(Camera.FieldOfView * Math.PI / 180 / 2) / 2);
			Camera.NearPlaneDistance = Camera.Position.Z / 10;
			Camera.FarPlaneDistance = Camera.Position.Z + (right - left);
		}
		/// <summary>
		/// The mapping depends on both sizes, so a change to either one recomputes it.
		/// </summary>
		private void OnRootGridSized(object sender, SizeChangedEventArgs args)
		{
			UpdateCoordinates();
		}
		private void OnRotatedControlSized(object sender, SizeChangedEventArgs args)
		{
			UpdateCoordinates();
		}
		
		private void StartEditOrder()
		{
			// start the crazy animation
			Storyboard sb = FindResource("AnimationPhase1") as Storyboard;
			sb.Begin(this);
			
			// The 3-D copy stands in for the live control while the flip runs.
			Rotator.Visibility = Visibility.Visible;
			HiddenControl.Visibility = Visibility.Hidden;
		}
		
		private void OnOrderEdit(object sender, RoutedEventArgs args)
		{
			if (ordersListBox.SelectedItem != null)
			{
				StartEditOrder();
			}
		}

		private void OnAnimationPhase1Completed(object sender, EventArgs args)
		{
			Storyboard sb = FindResource("AnimationPhase2") as Storyboard;
			sb.Begin(this);
			EditOrderFormImage.Visibility = Visibility.Visible;
		}
		private void OnAnimationPhase2Completed(object sender, EventArgs args)
		{
			// At the end of phase 2 the live form replaces its static image.
			EditOrderFormContainer.Visibility = Visibility.Visible;
			EditOrderFormImage.Visibility = Visibility.Hidden;
			
			// Hack so that ListBox declared in the template 
			// is set up correctly
			HiddenControl.Visibility = Visibility.Visible;
			HiddenControl.SetValue(Grid.ColumnSpanProperty, 1);
			HiddenControl.Opacity = 0;
		}
		
		/// <summary>
		/// This runs the steps of the forward flip in reverse: the live form is hidden and its
		/// image is shown for the back animation.
		/// </summary>
		private void OnClose(object sender, RoutedEventArgs args)
		{
			HiddenControl.Visibility = Visibility.Hidden;
			EditOrderFormContainer.Visibility = Visibility.Hidden;
			EditOrderFormImage.Visibility = Visibility.Visible;
			
			Storyboard sb = FindResource("BackAnimationPhase1") as Storyboard;
			sb.Begin(this);
		}

		private void OnBackAnimationPhase1Completed(object sender, EventArgs args)
		{
			EditOrderFormImage.Visibility = Visibility.Hidden;
			Storyboard sb = FindResource("BackAnimationPhase2") as Storyboard;
			sb.Begin(this);
		}
		private void OnBackAnimationPhase2Completed(object sender, EventArgs args)
		{
			Rotator.Visibility = Visibility.Hidden;
			// This restores the span and opacity that phase 2 changed.
			HiddenControl.SetValue(Grid.ColumnSpanProperty, 2);
			HiddenControl.Visibility = Visibility.Visible;
			HiddenControl.Opacity = 1;
		}
		
		private void OnOrdersListBoxScrollChanged(object sender, ScrollChangedEventArgs args)
		{
			// The list's vertical offset is mirrored into the copy's template scroller, so both
			// show the same rows.
			ScrollViewer viewer = FakeListBox.Template.FindName("ScrollBox", FakeListBox) as ScrollViewer;
			viewer.ScrollToVerticalOffset(args.VerticalOffset);
		}

		// === BUTTON HANDLERS ===
		
		private void OnOrderNew(object sender, RoutedEventArgs args)
		{
			Order NewOrder = new Order();
			NewOrder.Date = DateTime.Today;
			// AddMonths(18) moves the date 1.5 years ahead and clamps the day to the length of the
			// target month.
			NewOrder.ExpDate = NewOrder.Date.AddMonths(App.DefaultOrderValidityMonths);
			NewOrder.Product = ProductDescription.Products[0];	// select first product as default
			NewOrder.Quantity = 1;
			NewOrder.Card = App.DefaultCard;
			
			// Adding marks the list modified. Selecting and scrolling to the order before the flip
			// puts the new order in the form.
			Orders.Add(NewOrder);
			ordersListBox.SelectedItem = NewOrder;
			ordersListBox.ScrollIntoView(NewOrder);
			
			StartEditOrder();
		}

		private void OnOrderDelete(object sender, RoutedEventArgs args)
		{
			Order DeletedOrder = (Order) ordersListBox.SelectedItem;
			if (DeletedOrder != null)
			{
				if (MessageBox.Show("Do you want to delete the order?", "OrdersDemo", MessageBoxButton.YesNo) == MessageBoxResult.Yes)
				{
					Orders.Remove(DeletedOrder);
				}
			}
		}
	}
}
