/*
 * Drives the paint program through its user interface to draw the word TEST on a new 800 by 600
 * canvas, using the test-automation objects Sys, Log, TestedApps, Runner and aqUtils. Test starts
 * the program and picks Hello_w7 for the Win7 ribbon layout or Hello for older menu layouts. Both
 * entry points clear the canvas to black, select the text tool, then call SetColor and a
 * DrawString variant once per letter. Grey letters are drawn first at a y of 152 and coloured
 * letters are drawn over them 2 pixels up and left, which gives a shadow. Test then closes the
 * program, answers its prompt and waits for the process to end.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using FensaRex.TestComplete;
using FensaRex.script;

namespace Hello
{
	public class TestClass : Connect
	{
		/// <summary>
		/// Types one string at (x, y) on a menu-layout canvas in the font strFontName at size 72,
		/// then clicks away so the text is committed.
		/// </summary>
		public static void DrawString( var wMain, int x, int y, string strDraw, string strFontName)
		{
		    var wFontWindow;
		    var wWaitWindow;
		    var varFont;
		    
		    // Drags on the canvas starting at (x, y), laying out the text box that the Keys call
		    // further down types into.
		    var wToolBar = wMain["Window"].Invoke("AfxFrameOrView*", "", 1 )["Window"].Invoke("Afx*:8", "");
		    wToolBar["Drag"].Invoke( x, y, 100, 100 );
		    
		    // The Fonts window is taken as shown only if it both exists and is visible on screen;
		    // otherwise the Text Toolbar menu item is checked to bring it up.
		    wWaitWindow = wMain["Parent"]["Window"].Invoke("Afx*", "Fonts" )["Window"].Invoke("#*", "");
		    bool termcond = (bool)wWaitWindow["Exists"]  &&  (bool)wWaitWindow["VisibleOnScreen"];
		    
		    if ( ! termcond)
		    {
		        wMain["MainMenu"]["Check"].Invoke("View|Text Toolbar", true);
		    }
		    
		    // If a Fonts window appears, it is moved to (60, 40) with its width and height
		    // unchanged.
		    wFontWindow = wMain["Parent"]["WaitWindow"].Invoke("Afx*:8*", "Fonts");
		    termcond = ! (bool)wFontWindow["Exists"];
		    
		    if ( ! termcond)
		    {
		        wFontWindow["Position"].Invoke(60, 40, wFontWindow["Width"], wFontWindow["Height"] );
		    }
		    
		    // The first combo box holds the font name and the second holds the size; each one is
		    // changed only when its text differs from the wanted value.
		    varFont = wWaitWindow["Window"].Invoke("ComboBox","",1)["wText"];
		    
		    if (varFont != strFontName) 
		    {
		        wWaitWindow["Window"].Invoke("ComboBox","",1)["ClickItem"].Invoke(strFontName);
		    }
		    
		    varFont = wWaitWindow["Window"].Invoke("ComboBox","",2)["wText"];
		    
		    if (varFont != "72") 
		    {
		        wWaitWindow["Window"].Invoke("ComboBox","",2)["ClickItem"].Invoke("72");
		    }
		    
		    wToolBar["Window"].Invoke("AfxWnd*", "")["Window"].Invoke("Edit")["Keys"].Invoke(strDraw);
		    
		    // The click at (x - 5, y - 5) lands just outside the text box and ends editing; for x
		    // = 152 and y = 152 it clicks (147, 147).
		    wToolBar["Click"].Invoke(x - 5, y - 5);
		}
		
		/// <summary>
		/// Ribbon-layout version of DrawString: clicks the canvas at (x, y) to open a text box,
		/// sets the font family and the size 72 on the Text page's Font toolbar, selects a
		/// transparent background, types strDraw and clicks away.
		/// </summary>
		public static void DrawString_w7( var wPicture, var wRibbon, int x, int y, string strDraw, string strFontName)
		{
		    var wToolBar;
		    var varFont;
		    var wTextPage;
		    var wEditToolBar;
		    
		    wPicture["Click"].Invoke(x, y);
		    
		    wTextPage = wRibbon["Pane"].Invoke("Lower Ribbon")["Client"].Invoke(0)["PropertyPage"].Invoke("Text");
		    wToolBar = wTextPage["ToolBar"].Invoke("Font");
		    
		    varFont = wToolBar["ComboBox"].Invoke("Font family")["Edit"].Invoke("*")["Text"];
		    
		    if (varFont != strFontName)
		    {
		        // The drop-down is opened and closed before typing; the rich-edit box under
		        // NetUICtrlNotifySink 1 is then used for the family name, and index 2 below is
		        // used for the size.
		        wToolBar["ComboBox"].Invoke("Font family")["Button"].Invoke("Open")["Click"].Invoke(7, 9);
		        wToolBar["ComboBox"].Invoke("Font family")["Button"].Invoke("Close")["Click"].Invoke(7, 9);
		        
		        wEditToolBar = wPicture["Parent"]["Parent"]["Window"].Invoke("UIRibbonCommandBarDock", "UIRibbonDockTop")["Window"].Invoke("UIRibbonCommandBar", "Ribbon")["Window"].Invoke("UIRibbonWorkPane", "Ribbon")["Window"].Invoke("NUIPane")["PropertyPage"].Invoke("Ribbon")["Window"].Invoke("NetUICtrlNotifySink", "", 1)["Window"].Invoke("RICHEDIT50W");
		        
		        wEditToolBar["Click"].Invoke();
		        wEditToolBar["wText"] = strFontName;
		        // Enter applies the typed value; without it the combo box keeps its old entry.
		        wEditToolBar["Keys"].Invoke("[Enter]");
		    }
		    
		    varFont = wToolBar["ComboBox"].Invoke("Font size")["Edit"].Invoke("*")["Text"];
		    
		    if (varFont != "72")
		    {
		        wToolBar["ComboBox"].Invoke("Font size")["Button"].Invoke("Open")["Click"].Invoke(8, 9);
		        wToolBar["ComboBox"].Invoke("Font size")["Button"].Invoke("Close")["Click"].Invoke(7, 9);
		        
		        wEditToolBar = wPicture["Parent"]["Parent"]["Window"].Invoke("UIRibbonCommandBarDock", "UIRibbonDockTop")["Window"].Invoke("UIRibbonCommandBar", "Ribbon")["Window"].Invoke("UIRibbonWorkPane", "Ribbon")["Window"].Invoke("NUIPane")["PropertyPage"].Invoke("Ribbon")["Window"].Invoke("NetUICtrlNotifySink", "", 2)["Window"].Invoke("RICHEDIT50W");
		        
		        wEditToolBar["Click"].Invoke();
		        wEditToolBar["wText"] = "72";
		        wEditToolBar["Keys"].Invoke("[Enter]");
		    }
		    
		    wToolBar = wTextPage["ToolBar"].Invoke("Background");
		    
		    // A transparent background lets each coloured letter drawn 2 pixels from its grey copy
		    // leave the grey part visible instead of covering it with a filled box.
		    wToolBar["Button"].Invoke("Transparent")["ClickButton"].Invoke();
		    
		    wPicture["Window"].Invoke("AfxWnd42u")["Window"].Invoke("RICHEDIT50W")["Keys"].Invoke(strDraw);
		    // Clicking 15 pixels left of the start point ends text editing; for x = 450 it clicks
		    // (435, 150).
		    wPicture["Click"].Invoke(x - 15, y);
		}
		
		/// <summary>
		/// Opens the Edit Colors dialog, through the ribbon on Win7 and through the Colors menu
		/// elsewhere, and enters r, g and b into the custom-colour fields, then confirms with OK.
		/// </summary>
		public static void SetColor(var Paint, int r, int g, int b)
		{
		    var wElement;
		    var osName = Sys["OSInfo"]["Name"];
		    
		    if (osName == "Win7")
		    {
		        Paint["Window"].Invoke("MSPaintApp", "*")["Window"].Invoke("UIRibbonCommandBarDock", "UIRibbonDockTop")["Window"].Invoke("UIRibbonCommandBar", "Ribbon")["Window"].Invoke("UIRibbonWorkPane", "Ribbon")["Window"].Invoke("NUIPane")["PropertyPage"].Invoke("Ribbon")["Pane"].Invoke("Lower Ribbon")["Client"].Invoke(0)["PropertyPage"].Invoke("Home")["ToolBar"].Invoke("Colors")["Button"].Invoke("Edit colors")["ClickButton"].Invoke();
		    }
		    else
		    {
		        Paint["Window"].Invoke("MSPaintApp", "*")["MainMenu"]["Click"].Invoke("Colors|Edit Colors...");
		    }
		    
		    wElement = Paint["Window"].Invoke("#32770", "Edit Colors");
		    // The Define Custom Colors button is clicked only while it is enabled, so the custom
		    // fields are shown before they are written.
		    bool termcond = (bool)wElement["Window"].Invoke("Button", "&Define Custom Colors >>" )["Enabled"];
		    
		    if (termcond)
		    {
		        wElement["Window"].Invoke("Button", "&Define Custom Colors >>" )["ClickButton"].Invoke();
		    }
		    
		    // Edit boxes 4, 5 and 6 take the red, green and blue values; every caller passes
		    // values from 0 to 255.
		    wElement["Window"].Invoke("Edit","",4)["wText"] = r;
		    wElement["Window"].Invoke("Edit","",5)["wText"] = g;
		    wElement["Window"].Invoke("Edit","",6)["wText"] = b;
		    wElement["Window"].Invoke("Button", "OK")["ClickButton"].Invoke();
		}
		
		/// <summary>
		/// Win7 entry point: maximizes the main window, creates a new image, sets it to 800 by 600
		/// pixels in colour, fills it black and draws the grey and coloured letters.
		/// </summary>
		public static void Hello_w7(var mspaint)
		{
		  var activeWindow;
		  var varWindow;
		  var wImageProperties;
		  var wRibbon;
		  var wMSToolbar;
		  var wMSToolBox;
		  var wPictureToDraw;
		  
		  var varFont = "Arial";
		  
		  // Waits up to 5000 ms for the main window.
		  activeWindow = mspaint["WaitWindow"].Invoke("MSPaintApp", "*", 1, 5000 );
		  activeWindow["Maximize"].Invoke(); 
		  
		  wRibbon = activeWindow["Window"].Invoke("UIRibbonCommandBarDock", "UIRibbonDockTop")["Window"].Invoke("UIRibbonCommandBar", "Ribbon")["Window"].Invoke("UIRibbonWorkPane", "Ribbon")["Window"].Invoke("NUIPane")["PropertyPage"].Invoke("Ribbon");
		  
		  wRibbon["Button"].Invoke(1)["GridDropDownButton"].Invoke("Application menu")["Click"].Invoke();
		  
		  mspaint["Window"].Invoke("Net UI Tool Window Layered")["Window"].Invoke("NetUIHWND")["Pane"].Invoke(0)["Client"].Invoke(0)["Grouping"].Invoke(0)["MenuItem"].Invoke("New")["Click"].Invoke();
		  
		  // After New, any window that appears within 2000 ms is taken as a prompt and answered
		  // with the n key; if none appears, nothing is sent.
		  varWindow = mspaint["WaitWindow"].Invoke("#*", "*", 1, 2000);
		  
		  if ((bool)varWindow["Exists"])
		  {
		    varWindow["Keys"].Invoke("n");
		  }
		  
		  wRibbon["Button"].Invoke(1)["GridDropDownButton"].Invoke("Application menu")["Click"].Invoke();
		  
		  mspaint["Window"].Invoke("Net UI Tool Window Layered")["Window"].Invoke("NetUIHWND")["Pane"].Invoke(0)["Client"].Invoke(0)["Grouping"].Invoke(3)["MenuItem"].Invoke("Properties")["Click"].Invoke();
		  
		  wImageProperties = mspaint["Window"].Invoke("#32770", "Image Properties");
		  
		  wImageProperties["Window"].Invoke("Button", "&Pixels" )["ClickButton"].Invoke();
		  wImageProperties["Window"].Invoke("Button", "Co&lor" )["ClickButton"].Invoke();
		  
		  wImageProperties["Window"].Invoke("Edit","" ,1)["wText"] = 800;
		  wImageProperties["Window"].Invoke("Edit","" ,2)["wText"] = 600;
		  
		  wImageProperties["Window"].Invoke("Button", "OK")["ClickButton"].Invoke();
		  
		  wMSToolbar = wRibbon["Pane"].Invoke("Lower Ribbon")["Client"].Invoke(0)["PropertyPage"].Invoke("Home")["ToolBar"].Invoke("Colors")["Grouping"].Invoke(0);
		  
		  wMSToolBox = wRibbon["Pane"].Invoke("Lower Ribbon")["Client"].Invoke(0)["PropertyPage"].Invoke("Home")["ToolBar"].Invoke("Tools");
		  
		  // The canvas window found here is the target of every click and of each DrawString_w7
		  // call below.
		  wPictureToDraw = activeWindow["Window"].Invoke("MSPaintView")["Window"].Invoke("Afx:*:8"); 
		  
		  SetColor(mspaint, 0, 0, 0);
		  
		  // Black is set first, so the fill click at (10, 10) paints the whole new canvas black.
		  wMSToolBox["Button"].Invoke("Fill with color")["ClickButton"].Invoke();
		  
		  wPictureToDraw["Click"].Invoke(10, 10);
		  
		  wMSToolBox["Button"].Invoke("Text")["ClickButton"].Invoke();
		  
		  SetColor(mspaint, 100, 100, 100);
		   
		  // Drawing a single space first runs the font and size setup once before any visible
		  // letter is drawn.
		  DrawString_w7(wPictureToDraw, wRibbon, 152, 152, " ", varFont);   
		    
		  DrawString_w7(wPictureToDraw, wRibbon, 152, 152, "T", varFont);
		  
		  DrawString_w7(wPictureToDraw, wRibbon, 252, 152, "E", varFont);
		      
		  DrawString_w7(wPictureToDraw, wRibbon, 352, 152, "S", varFont);
		  
		  DrawString_w7(wPictureToDraw, wRibbon, 452, 152, "T", varFont);
		  
		  // Each coloured letter sits 2 pixels up and left of its grey copy, for example red T at
		  // (150, 150) over grey T at (152, 152).
		  SetColor(mspaint, 255, 0, 0);
		          
		  DrawString_w7(wPictureToDraw, wRibbon, 150, 150, "T", varFont);   
		    
		  SetColor(mspaint, 0, 255, 0); 
		     
		  DrawString_w7(wPictureToDraw, wRibbon, 250, 150, "E", varFont);
		      
		  SetColor(mspaint, 0, 0, 255);
		  
		  DrawString_w7(wPictureToDraw, wRibbon, 350, 150, "S", varFont);
		  
		  SetColor(mspaint, 255, 0, 255);
		  
		  DrawString_w7(wPictureToDraw, wRibbon, 450, 150, "T", varFont);
		}
		
		/// <summary>
		/// Entry point for the menu layouts (WinNT, Win2000, WinXP and others); it does the same
		/// steps as Hello_w7 through the menus, the Tools and Colors bars and DrawString.
		/// </summary>
		public static void Hello(var mspaint)
		{
		    var wFontWindow;
		    var wMainWindow;
		    var varWindow;
		    var varWindow2;
		    var wMenuColors;
		    var wMouseZone;
		    var wMenuTools;
		    var curWindow;
		    
		    var osName = Sys["OSInfo"]["Name"];
		    
		    bool termcond = (osName == "WinNT");
		    var blnWindowsVersion = (termcond);
		   
		    termcond = (osName == "Win2000");
		    var blnWin2000Version = (termcond);
		    
		    termcond = (osName == "WinXP");
		    var blnWindowsXP = (termcond);
		    
		    // Only on Win2000 are tools chosen by clicking a numbered ToolChild window; on any
		    // other system they are chosen by fixed coordinates inside the Tools bar.
		    var blnFitWindow = blnWin2000Version;
		    
		    var varFont = "Arial";
		    
		    // Moves a Fonts window to (60, 40) if one is already open when the run starts.
		    wFontWindow = mspaint["WaitWindow"].Invoke("Afx*:8*", "Fonts");
		    termcond = ! (bool)wFontWindow["Exists"];
		    if (! termcond)
		    {
		        wFontWindow["Position"].Invoke(60, 40, wFontWindow["Width"], wFontWindow["Height"] );
		    }
		    
		               
		    wMainWindow = mspaint["WaitWindow"].Invoke("MSPaintApp", "*", 1, 5000);
		    varWindow = wMainWindow["Window"].Invoke("AfxControlBar*", "Colors")["Window"].Invoke("AfxWnd*", "Colors");
		    wMenuColors = varWindow;
		    varWindow2 = wMainWindow["Window"].Invoke("AfxControlBar*", "Tools")["Window"].Invoke("AfxWnd*", "Tools");
		    wMenuTools = varWindow2;
		    
		    wMainWindow["Maximize"].Invoke();
		    
		    // Checking Tool Box and Color Box makes sure both bars are shown before they are
		    // clicked.
		    wMainWindow["MainMenu"]["Check"].Invoke("View|Tool Box", true); 
		    wMainWindow["MainMenu"]["Check"].Invoke("View|Color Box", true); 
		    wMainWindow["MainMenu"]["Click"].Invoke("File|New");
		    
		    varWindow = mspaint["WaitWindow"].Invoke("#*", "*", 1, 1000);
		    
		    termcond = ! (bool)varWindow["Exists"];
		    if (! termcond)
		    {
		      varWindow["Keys"].Invoke("n");
		    }
		    
		    wMainWindow["MainMenu"]["Click"].Invoke("Image|Attributes...");
		    curWindow = mspaint["WaitWindow"].Invoke("#*", "Attributes", 1, 2000);
		    
		    // WinNT labels the unit button Pels, and every other system labels it Pixels.
		    termcond = (bool)blnWindowsVersion;
		    if (termcond)
		    {
		        curWindow["Window"].Invoke("Button", "&Pels" )["ClickButton"].Invoke();
		    } 
		    else
		    {
		        curWindow["Window"].Invoke("Button", "&Pixels" )["ClickButton"].Invoke();
		    }
		    
		    curWindow["Window"].Invoke("Button", "Co&lors" )["ClickButton"].Invoke();
		    
		    curWindow["Window"].Invoke("Edit","" ,1)["wText"] = "800";
		    curWindow["Window"].Invoke("Edit","" ,2)["wText"] = "600";
		    
		    curWindow["Window"].Invoke("Button", "OK")["ClickButton"].Invoke();
		    
		    SetColor(mspaint, 0, 0, 0);
		    
		    // select fill instrument
		    termcond = (bool)blnFitWindow;
		    if (termcond)
		    {
		     // ToolChild 4 is the fill tool here, as the comment above says, and ToolChild 10
		     // below is the text tool.
		     wMenuTools["Window"].Invoke("ToolChild", "", 4)["Click"].Invoke(13, 12);
		    } 
		    else
		    {
		     wMenuTools["Click"].Invoke(43, 36);
		    }
		      
		    // click in the picture
		    wMouseZone = wMainWindow["Window"].Invoke("AfxFrameOrView*", "", 1)["Window"].Invoke("Afx*:8", "");
		    wMouseZone["Click"].Invoke(10,10);
		    
		    // select text instrument
		    termcond = (bool)blnFitWindow;
		    if (termcond)
		    {
		       wMenuTools["Window"].Invoke("ToolChild", "", 10)["Click"].Invoke(10, 9);
		    }
		    else
		    {
		      wMenuTools["Click"].Invoke(43, 110);
		    }
		    
		    wMenuTools["Click"].Invoke(25, 252);
		    // then set a color before the text is drawn
		    
		      
		    SetColor(mspaint, 100, 100, 100);
		      
		    // Like the space in Hello_w7, this first call runs the font setup before any visible
		    // letter is drawn.
		    DrawString(wMainWindow, 150, 150, " ", varFont);   
		    
		    DrawString(wMainWindow, 152, 152, "T", varFont);
		  
		    DrawString(wMainWindow, 252, 152, "E", varFont);
		      
		    DrawString(wMainWindow, 352, 152, "S", varFont);
		  
		    DrawString(wMainWindow, 452, 152, "T", varFont);
		    
		    SetColor(mspaint, 255, 0, 0);
		        
		    DrawString(wMainWindow, 150, 150, "T", varFont);   
		    
		    SetColor(mspaint, 0, 255, 0);
		      
		    DrawString(wMainWindow, 250, 150, "E", varFont);
		      
		    SetColor(mspaint, 0, 0, 255);
		  
		    DrawString(wMainWindow, 350, 150, "S", varFont);
		  
		    SetColor(mspaint, 255, 0, 255);
		  
		    DrawString(wMainWindow, 450, 150, "T", varFont);
		}
		
		/// <summary>
		/// Starts the program configured as Paint_NT, runs the drawing for the current OS, then
		/// closes the program.
		/// </summary>
		public static void Test()
		{
		  var process;
		  var verInfo;
		  
		  try
		  {
		    TestedApps["Paint_NT"]["Run"].Invoke();
		    // Waits up to 5000 ms for the mspaint process; if it is not found, an error is logged
		    // and the test stops there.
		    process = Sys["WaitProcess"].Invoke("mspaint", 5000);
		 
		    if (! (bool)process["Exists"])
		    {
		      Log["Error"].Invoke("The \"MSPaint\" process was not found.", "Make sure the path was specified correctly in the list of tested applications.");   
		      return;
		    }
		    
		    verInfo = Sys["OSInfo"]["Name"];
		    bool termcond = (verInfo == "Win7");
		    // Only Win7 takes the ribbon path; every other OS name goes to Hello.
		    if (termcond) Hello_w7(process); else Hello(process);
		  
		    process["Close"].Invoke();
		    // The n key answers the prompt shown after Close; without this answer the program
		    // would stay open and the wait below would run until its limit.
		    Sys["Keys"].Invoke("n"); 
		    // Polls every 500 ms, for up to 30 s, until the process has exited, so Application.Exit
		    // runs only after the program is gone; a program still open then is logged.
		    for (int waited = 0; (bool)process["exists"]; waited += 500) 
		    {
		      if (waited >= 30000)
		      {
		        Log["Error"].Invoke("The \"MSPaint\" process did not close.");
		        break;
		      }
		      aqUtils["Delay"].Invoke(500); 
		    }
		    
		    Application.Exit();
		    
		  }catch (Exception e)
		  {
		    // Any exception stops the test run and shows its message in a message box.
		    Runner["Stop"].Invoke();
		    MessageBox.Show(e.Message);
		  }
		}
	}
}
