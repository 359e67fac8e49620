/*
 * Hosts a web application in a WebView2 control inside a Windows Forms window, with a small
 * floating navigation panel drawn over it. On Load the window is hidden and a WebView2 environment
 * is created on a cache folder. Once the engine is ready, a handler configures it, hooks the
 * request, message, permission and new-window events, builds the panel and opens the
 * tenant-selection page. The page drives the window with string messages: "pageLoaded" reveals it
 * and "doubleClick" toggles between borderless top-most and bordered. The panel shrinks after a
 * pause, expands on hover and can be dragged by its handle.
 */
namespace PLayer
{
    using System;
    using System.Drawing;
    using System.IO;
    using System.Windows.Forms;
    using Microsoft.Web.WebView2.Core;

    /// <summary>
    /// Form whose client area is filled by the browser view, with the navigation panel layered
    /// above it.
    /// </summary>
    public class InitScreen : Form
    {
        private System.ComponentModel.IContainer? components = null;
        private Microsoft.Web.WebView2.WinForms.WebView2 webView21;
        private Panel navigationPanel;
        private Button homeButton;
        private Button backButton;
        private Panel dragHandle;
        private System.Windows.Forms.Timer hideTimer;
        private System.Windows.Forms.Timer shrinkTimer;
        /// <summary>
        /// True while the panel is in its 25x25 icon-only mode; Shrink and Expand set it, and the
        /// hover and timer handlers read it so neither step runs twice in a row.
        /// </summary>
        private bool isNavigationShrunken = false;
        private bool isDragging = false;
        /// <summary>
        /// Point where the left press landed, in drag-handle coordinates; each later move is
        /// measured against it.
        /// </summary>
        private Point dragOffset = Point.Empty;
        /// <summary>
        /// Starts true to match the borderless primary-screen bounds set on Load, becomes false
        /// once WebView2 initializes, and is flipped by the "doubleClick" message.
        /// </summary>
        bool fullscreen = true;

        public InitScreen()
        {
             // Reading Handle forces the window handle to exist here, before InitializeComponent,
             // so it can be passed to ScreenRecordingBlocker.BlockScreen.
             ScreenRecordingBlocker.BlockScreen(this.Handle);
            // Inicializa los componentes gráficos
            InitializeComponent();
        }

        /// <summary>
        /// Registered after InitScreen_StartWebView, so it runs second on Load, after that handler
        /// has returned at its first pending await; its FixedSingle border replaces the None set
        /// there until initialization switches to Sizable.
        /// </summary>
        private void InitScreen_Load(object sender, EventArgs e)
        {
            FormBorderStyle = FormBorderStyle.FixedSingle;
            MaximizeBox = true;

            this.Icon = Icon.ExtractAssociatedIcon(Application.ExecutablePath);
        }
        /// <summary>
        /// The designer container is released only on explicit disposal; the base Form then
        /// disposes its controls, including the WebView and the panel.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// async void because it is a Load event handler. It hides the form and stretches it
        /// borderless over the primary screen, then creates the engine. Any exception, from folder
        /// creation onward, is shown with its full text.
        /// </summary>
        private async void InitScreen_StartWebView(object sender, EventArgs e)
        {
            // The form stays hidden until the page posts "pageLoaded" to messageFromClient.
            this.Visible = false;
            this.WindowState = FormWindowState.Normal;
            this.FormBorderStyle = FormBorderStyle.None;
            this.Bounds = Screen.PrimaryScreen.Bounds;
            this.Icon = Icon.ExtractAssociatedIcon(Application.ExecutablePath);
            try
            {
                // The folder becomes the WebView2 user data folder, where browser profile data is
                // kept between runs.
                if (!Directory.Exists(Program._cacheFolderPath))
                {
                    Directory.CreateDirectory(Program._cacheFolderPath);
                }

                // Extra Chromium command-line argument passed to the browser processes this
                // environment starts.
                var options = new CoreWebView2EnvironmentOptions(
                    "--disable-site-isolation-trials"
                );

                // A null first argument makes WebView2 use the installed runtime instead of a
                // fixed browser folder.
                var env = await CoreWebView2Environment.CreateAsync(null, Program._cacheFolderPath, options);

                // Empieza a inicializar el motor de WebView2 (Edge)
                await webView21.EnsureCoreWebView2Async(env);

                // Queued with BeginInvoke so it runs after the current handler returns. It
                // discards any panel and timers already built, since the initialization-completed
                // handler also calls CreateNavigationPanel, and creates fresh ones.
                this.BeginInvoke(new Action(() =>
                {
                    CreateNavigationPanelForced();
                }));
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
            }
        }

        /// <summary>
        /// Builds the 1200x600 WebView at the origin and wires the form events. Load gets two
        /// handlers, InitScreen_StartWebView first, and that order decides which border style wins
        /// during startup.
        /// </summary>
        private void InitializeComponent()
        {
            this.webView21 = new Microsoft.Web.WebView2.WinForms.WebView2();
            ((System.ComponentModel.ISupportInitialize)(this.webView21)).BeginInit();
            this.SuspendLayout();
            this.Load += new EventHandler(InitScreen_StartWebView);
            // 
            // webView21
            // 
            this.webView21.CreationProperties = null;
            this.webView21.DefaultBackgroundColor = System.Drawing.Color.White;
            this.webView21.Location = new System.Drawing.Point(0, 0);
            this.webView21.Name = "webView21";
            this.webView21.Size = new System.Drawing.Size(1200, 600);
            this.webView21.TabIndex = 0;
            this.webView21.ZoomFactor = 1D;
            this.webView21.CoreWebView2InitializationCompleted += this.CoreWebView2InitializationCompleted;
            // 
            // InitScreen
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 15F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1200, 600);
            this.Controls.Add(this.webView21);
            this.Name = "InitScreen";
            this.Text = "Vstudy: " + Program.version;
            this.Load += new System.EventHandler(InitScreen_Load);
            this.MouseMove += new MouseEventHandler(InitScreen_MouseMove);
            ((System.ComponentModel.ISupportInitialize)(this.webView21)).EndInit();
            this.ResumeLayout(false);
            this.Resize += new EventHandler(this.InitScreen_Resize);
        }
        private void CoreWebView2InitializationCompleted(object? sender, CoreWebView2InitializationCompletedEventArgs e)
        {
            // On failure, or if the engine object is still null, only the exception message is
            // shown, and no handlers or navigation are set up.
            if (!e.IsSuccess || webView21?.CoreWebView2 == null)
            {
                MessageBox.Show("WebView2 failed: " + e.InitializationException?.Message);
                return;
            }

            webView21.CoreWebView2.Settings.IsScriptEnabled = true;
            webView21.CoreWebView2.Settings.AreDefaultContextMenusEnabled = true;
            webView21.CoreWebView2.Settings.AreDevToolsEnabled = true;
            webView21.CoreWebView2.Settings.AreBrowserAcceleratorKeysEnabled = true;
            webView21.CoreWebView2.Settings.AreHostObjectsAllowed = true;
            // Keeps the flag in step with the bordered window set just below, so the first
            // "doubleClick" switches to borderless mode.
            fullscreen = false;
            this.FormBorderStyle = FormBorderStyle.Sizable;
            this.WindowState = FormWindowState.Maximized;
            this.TopMost = false;

            webView21.CoreWebView2.WebMessageReceived += messageFromClient;
            webView21.CoreWebView2.NavigationStarting += CoreWebView2_NavigationStarting;
            // WebResourceRequested only fires for requests matching an added filter; "*" over
            // every context makes it fire for all of them, which the header logic relies on.
            webView21.CoreWebView2.AddWebResourceRequestedFilter("*", CoreWebView2WebResourceContext.All);
            webView21.CoreWebView2.WebResourceRequested += CoreWebView2_WebResourceRequested;

            webView21.CoreWebView2.PermissionRequested += CoreWebView2_PermissionRequested;

            webView21.CoreWebView2.NewWindowRequested += CoreWebView2_NewWindowRequested;

            // The panel is built before the first navigation starts.
            CreateNavigationPanel();

            webView21.CoreWebView2.Navigate("https://classes.example/select-tenants");
        }
        
        private void CoreWebView2_NavigationStarting(object? sender, CoreWebView2NavigationStartingEventArgs e)
        {
            Uri uri = new Uri(e.Uri);
            if (uri.AbsolutePath.ToLower().Contains("/login"))
            {
            }
        }

        /// <summary>
        /// Every request gets desktop-app: true. The machine key and name are added only when the
        /// URI starts with Program.domain plus "/" and either ends with "/login", "/register" or
        /// "/api/verify-platform" or contains "/select-tenants". Example: Program.domain +
        /// "/select-tenants?disabled_auto_connect=1" matches through IndexOf, but Program.domain +
        /// "/login?next=x" does not, because it no longer ends with "/login".
        /// </summary>
        private void CoreWebView2_WebResourceRequested(object? sender, CoreWebView2WebResourceRequestedEventArgs e)
        {
            // If setting the header throws, the exception is swallowed and the request goes out
            // without it.
            try
            {
                e.Request.Headers.SetHeader("desktop-app", "true");
            }
            catch (Exception)
            { }

            // Las cabeceras de la máquina solo van al propio sitio
            if (e.Request.Uri.StartsWith(Program.domain + "/", StringComparison.OrdinalIgnoreCase) && (
                e.Request.Uri.EndsWith("/login", StringComparison.OrdinalIgnoreCase) ||
                e.Request.Uri.EndsWith("/register", StringComparison.OrdinalIgnoreCase) ||
                e.Request.Uri.IndexOf("/select-tenants", StringComparison.OrdinalIgnoreCase) >= 0
                ||
                e.Request.Uri.EndsWith("/api/verify-platform", StringComparison.OrdinalIgnoreCase)))
            {
                // Errors while getting the key or name are swallowed, so the request proceeds
                // without these headers instead of failing.
                try
                {
                    string machineKey = MachineKeyProvider.GetMachineKey(); // Tu función para obtener la key única
                    string machineNameInfo = MachineName.GetWindowsVersion(); // Tu función para obtener el nombre de la máquina
                    e.Request.Headers.SetHeader("x-desktop-key", machineKey);
                    e.Request.Headers.SetHeader("x-desktop-name", machineNameInfo);
                }
                catch (Exception)
                { }
            }
        }


        //Mensajes de la web a la App
        public void messageFromClient(Object sender, CoreWebView2WebMessageReceivedEventArgs e)
        {
            // The page signals the window with plain strings, and any text other than
            // "doubleClick" or "pageLoaded" is ignored.
            string message = e.TryGetWebMessageAsString();

            if (message == "doubleClick")
            {
                // The target mode comes from the current flag. With fullscreen false, "FullScreen"
                // is chosen and the window becomes borderless, maximized and top-most. With it
                // true, "borderScreen" restores a sizable, normal, non-top-most window.
                message = (fullscreen == true) ? "borderScreen" : "FullScreen";

                if (message == "FullScreen")
                {
                    fullscreen = true;
                    this.FormBorderStyle = FormBorderStyle.None;
                    this.WindowState = FormWindowState.Maximized;
                    this.TopMost = true;
                }
                else if (message == "borderScreen")
                {
                    fullscreen = false;
                    this.FormBorderStyle = FormBorderStyle.Sizable;
                    this.WindowState = FormWindowState.Normal;
                    this.TopMost = false;
                }
            }
            else if (message == "pageLoaded")
            {
                // Shows the form hidden on Load and gives it focus.
                this.Visible = true;
                this.Activate();
            }
        }




        //Cada vez que la web necesite
        private void CoreWebView2_PermissionRequested(object? sender, CoreWebView2PermissionRequestedEventArgs e)
        {
            // Cámara, micrófono y notificaciones: el navegador pide permiso al usuario
            if (e.PermissionKind == CoreWebView2PermissionKind.Camera ||
                e.PermissionKind == CoreWebView2PermissionKind.Microphone ||
                e.PermissionKind == CoreWebView2PermissionKind.Notifications)
            {
                e.State = CoreWebView2PermissionState.Default; // El usuario decide
            }
            else
            {
                // Si no es un permiso que se deba permitir, se deja el comportamiento por defecto
                e.State = CoreWebView2PermissionState.Default;
            }
        }

        //Enlaces externos
        private void CoreWebView2_NewWindowRequested(object? sender, CoreWebView2NewWindowRequestedEventArgs e)
        {
            // Las páginas de otros sitios abren su propia ventana del navegador
            if (!e.Uri.StartsWith(Program.domain + "/", StringComparison.OrdinalIgnoreCase)) return;
            // Only URIs starting with Program.domain plus "/" reach here; marking the event
            // handled stops WebView2 from opening a separate window, and the page loads in this
            // view instead.
            e.Handled = true; // Indicar que manejamos la apertura de la ventana
            // Cargar la URL en el control actual
            webView21.CoreWebView2.Navigate(e.Uri);
        }

        //Si quiero cambiar el size del Windows
        private void InitScreen_Resize(object? sender, System.EventArgs e)
        {
            // With the WebView's default layout it would stay 1200x600; this keeps it matching the
            // client area whenever the window changes size.
            webView21.Size = this.ClientSize;
        }

        /// <summary>
        /// Shows and expands the panel when the pointer comes within 100 pixels of the panel's
        /// top-left corner on both axes, or of (20, 20) if there is no panel. Example: a pointer at
        /// (110, 50) against (20, 20) is 90 and 30 away, so the panel shows; at (130, 50) the
        /// 110-pixel horizontal gap is too far.
        /// </summary>
        private void InitScreen_MouseMove(object? sender, MouseEventArgs e)
        {
            // Verificar si el mouse está cerca de la esquina superior izquierda (donde está el panel)
            Point panelLocation = navigationPanel?.Location ?? new Point(20, 20);
            if (Math.Abs(e.X - panelLocation.X) < 100 && Math.Abs(e.Y - panelLocation.Y) < 100)
            {
                ShowNavigationPanel();
                if (isNavigationShrunken)
                {
                    ExpandNavigationPanel();
                }
            }
        }

        /// <summary>
        /// Also attached to the handle and both buttons: moving from the panel onto a child raises
        /// the panel's MouseLeave, and the child's MouseEnter then cancels the countdown that leave
        /// started.
        /// </summary>
        private void NavigationPanel_MouseEnter(object? sender, EventArgs e)
        {
            // Mostrar el panel cuando el mouse entra
            hideTimer?.Stop();
            shrinkTimer?.Stop();
            if (isNavigationShrunken)
            {
                ExpandNavigationPanel();
            }
            ShowNavigationPanel();
        }

        private void NavigationPanel_MouseLeave(object? sender, EventArgs e)
        {
            // Empezar a reducir cuando el mouse sale del panel
            if (!isNavigationShrunken)
            {
                // Starts the 10-second countdown after which ShrinkTimer_Tick shrinks the panel.
                shrinkTimer?.Start();
            }
        }

        private void DragHandle_MouseDown(object? sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                isDragging = true;
                dragOffset = new Point(e.X, e.Y);
                dragHandle.Cursor = Cursors.SizeAll;
            }
        }

        /// <summary>
        /// Coordinates are relative to the handle, which moves with the panel, so each move shifts
        /// the panel by the pointer's offset from the press point. Example: a press at (4, 10) and
        /// a move to (9, 12) shift the panel 5 right and 2 down.
        /// </summary>
        private void DragHandle_MouseMove(object? sender, MouseEventArgs e)
        {
            if (isDragging && e.Button == MouseButtons.Left)
            {
                Point newLocation = new Point(
                    navigationPanel.Location.X + e.X - dragOffset.X,
                    navigationPanel.Location.Y + e.Y - dragOffset.Y
                );

                // Mantener el panel dentro del formulario
                if (newLocation.X >= 0 && newLocation.X <= this.Width - navigationPanel.Width &&
                    newLocation.Y >= 0 && newLocation.Y <= this.Height - navigationPanel.Height)
                {
                    // A move that would put any part of the panel outside the form's outer size is
                    // dropped as a whole, not clamped, so the panel stays at its last valid spot.
                    navigationPanel.Location = newLocation;
                }
            }
        }

        private void DragHandle_MouseUp(object? sender, MouseEventArgs e)
        {
            // Later moves without a fresh left press no longer shift the panel.
            isDragging = false;
            dragHandle.Cursor = Cursors.SizeAll;
        }

        /// <summary>
        /// Creates the panel if none has been built, then raises it above the WebView and cancels
        /// any pending hide.
        /// </summary>
        private void ShowNavigationPanel()
        {
            // Si el panel no existe, crearlo
            if (navigationPanel == null)
            {
                CreateNavigationPanel();
            }
            
            if (navigationPanel != null)
            {
                navigationPanel.Visible = true;
                navigationPanel.BringToFront(); // Asegurar que esté visible sobre el WebView
                hideTimer?.Stop();
            }
        }

        /// <summary>
        /// Stopping here makes each start of hideTimer hide the panel at most once, after 30
        /// seconds.
        /// </summary>
        private void HideTimer_Tick(object? sender, EventArgs e)
        {
            if (navigationPanel != null)
            {
                navigationPanel.Visible = false; // Finaliza el timeout
            }
            hideTimer?.Stop();
        }

        /// <summary>
        /// Stops itself after one tick, so the shrink countdown must be started again by a mouse
        /// leave or by ExpandNavigationPanel.
        /// </summary>
        private void ShrinkTimer_Tick(object? sender, EventArgs e)
        {
            if (!isNavigationShrunken)
            {
                ShrinkNavigationPanel();
            }
            shrinkTimer?.Stop();
        }

        
        /// <summary>
        /// Hiding the handle means the panel cannot be dragged while shrunk; does nothing if no
        /// panel exists.
        /// </summary>
        private void ShrinkNavigationPanel()
        {
            if (navigationPanel == null) return;
            
            isNavigationShrunken = true;
            
            // Reducir el tamaño del panel
            navigationPanel.Size = new Size(25, 25);
            
            // Ocultar el tirador de arrastre
            if (dragHandle != null)
                dragHandle.Visible = false;
            
            // Reducir tamaño de botones
            if (homeButton != null)
            {
                homeButton.Size = new Size(10, 10);
                homeButton.Location = new Point(2, 2);
                homeButton.Text = "🏠"; // Solo icono
                homeButton.Font = new Font("Segoe UI Emoji", 6);
            }
            
            if (backButton != null)
            {
                backButton.Size = new Size(10, 10);
                // Home spans x 2 to 12 and Back x 14 to 24, so both fit inside the 25-pixel panel
                // with a 2-pixel gap.
                backButton.Location = new Point(14, 2);
                backButton.Text = "←"; // Solo flecha
                backButton.Font = new Font("Segoe UI", 6, FontStyle.Bold);
            }
            
            // Cambiar a color más transparente cuando está reducido
            navigationPanel.BackColor = Color.FromArgb(100, 50, 50, 50);
        }

        /// <summary>
        /// Restores the 140x35 layout from CreateNavigationPanel, though with a darker grey
        /// background than at creation.
        /// </summary>
        private void ExpandNavigationPanel()
        {
            if (navigationPanel == null) return;
            
            isNavigationShrunken = false;
            
            // Restaurar tamaño original
            navigationPanel.Size = new Size(140, 35);
            
            // Mostrar el tirador de arrastre
            if (dragHandle != null)
                dragHandle.Visible = true;
            
            // Restaurar tamaño original de botones
            if (homeButton != null)
            {
                homeButton.Size = new Size(55, 25);
                homeButton.Location = new Point(5, 5);
                homeButton.Text = "🏠 Home";
                homeButton.Font = new Font("Segoe UI", 8, FontStyle.Bold);
            }
            
            if (backButton != null)
            {
                backButton.Size = new Size(55, 25);
                backButton.Location = new Point(65, 5);
                backButton.Text = "← Back";
                backButton.Font = new Font("Segoe UI", 8, FontStyle.Bold);
            }
            
            // Restaurar color original
            navigationPanel.BackColor = Color.FromArgb(200, 50, 50, 50);
            
            // Reiniciar el timer de reducción
            shrinkTimer?.Stop();
            // Stop then Start resets the interval, so the panel shrinks again 10 seconds after
            // expanding unless the pointer enters it first.
            shrinkTimer?.Start();
        }

        /// <summary>
        /// Builds the panel, handle, buttons and both timers, overwriting whatever the fields held,
        /// then starts the shrink countdown. Across the 140-pixel width, Home takes x 5 to 60, Back
        /// 65 to 120 and the handle 125 to 135.
        /// </summary>
        private void CreateNavigationPanel()
        {
            // Crear panel de navegación flotante con más transparencia
            navigationPanel = new Panel()
            {
                BackColor = Color.FromArgb(200, 100, 100, 100), // Más transparente y gris en lugar de azul
                Location = new System.Drawing.Point(20, 20),
                Size = new System.Drawing.Size(140, 35), // Un poco más compacto
                Visible = true // Visible desde el inicio
            };

            // Agregar eventos del mouse al panel
            navigationPanel.MouseEnter += NavigationPanel_MouseEnter;
            navigationPanel.MouseLeave += NavigationPanel_MouseLeave;
            
            // Agregar tirador de arrastre
            dragHandle = new Panel()
            {
                BackColor = Color.Transparent,
                Location = new Point(125, 5), // Esquina derecha, bien visible
                Size = new Size(10, 25), // Tirador más grande y visible
                Cursor = Cursors.SizeAll
            };
            
            // Hacer el tirador más visible con un patrón de puntos
            dragHandle.BackColor = Color.FromArgb(150, 100, 100, 100); // Fondo gris sutil
            // Draws two columns of three 2x2 white dots at x 3 and 6 and y 5, 10 and 15; the brush
            // is disposed after each paint.
            dragHandle.Paint += (s, pe) => {
                using (var brush = new SolidBrush(Color.White))
                {
                    // Dibujar 3 puntos verticales para simular el handle
                    for (int i = 0; i < 3; i++)
                    {
                        pe.Graphics.FillEllipse(brush, 3, 5 + (i * 5), 2, 2);
                        pe.Graphics.FillEllipse(brush, 6, 5 + (i * 5), 2, 2);
                    }
                }
            };
            
            // The drag handlers and the panel's MouseEnter are both attached, so grabbing the
            // handle also cancels the shrink countdown.
            dragHandle.MouseDown += DragHandle_MouseDown;
            dragHandle.MouseMove += DragHandle_MouseMove;
            dragHandle.MouseUp += DragHandle_MouseUp;
            dragHandle.MouseEnter += NavigationPanel_MouseEnter;
            
            // Botón Home
            homeButton = new Button()
            {
                BackColor = Color.FromArgb(0, 123, 255),
                FlatStyle = FlatStyle.Flat,
                FlatAppearance = { BorderSize = 0 },
                ForeColor = Color.White,
                Location = new Point(5, 5),
                Size = new Size(55, 25),
                Text = "🏠 Home",
                Font = new Font("Segoe UI", 8, FontStyle.Bold),
                UseVisualStyleBackColor = false
            };
            homeButton.Click += HomeButton_Click;
            homeButton.MouseEnter += NavigationPanel_MouseEnter;

            // Botón Back
            backButton = new Button()
            {
                BackColor = Color.FromArgb(108, 117, 125),
                FlatStyle = FlatStyle.Flat,
                FlatAppearance = { BorderSize = 0 },
                ForeColor = Color.White,
                Location = new Point(65, 5),
                Size = new Size(55, 25),
                Text = "← Back",
                Font = new Font("Segoe UI", 8, FontStyle.Bold),
                UseVisualStyleBackColor = false
            };
            backButton.Click += BackButton_Click;
            backButton.MouseEnter += NavigationPanel_MouseEnter;
            
            // Inicializar timer para ocultar
            hideTimer = new System.Windows.Forms.Timer()
            {
                Interval = 30000 // 30 segundos
            };
            // Its tick hides the panel, and ShowNavigationPanel stops it.
            hideTimer.Tick += HideTimer_Tick;
            
            // Inicializar timer para reducir tamaño
            shrinkTimer = new System.Windows.Forms.Timer()
            {
                Interval = 10000 // 10 segundos
            };
            shrinkTimer.Tick += ShrinkTimer_Tick;

            // Agregar botones y tirador al panel
            navigationPanel.Controls.Add(homeButton);
            navigationPanel.Controls.Add(backButton);
            navigationPanel.Controls.Add(dragHandle);

            // Agregar panel al formulario
            this.Controls.Add(navigationPanel);
            
            // Asegurar que el panel esté en la parte superior
            navigationPanel.BringToFront();

            // Iniciar el timer para reducir tamaño
            shrinkTimer.Start();
        }
        
        /// <summary>
        /// Removes and disposes any existing panel, which disposes its child controls too, and both
        /// timers, before building new ones. The timers exist whenever the panel does, because
        /// CreateNavigationPanel creates them together.
        /// </summary>
        private void CreateNavigationPanelForced()
        {
            // Eliminar panel existente si existe
            if (navigationPanel != null)
            {
                this.Controls.Remove(navigationPanel);
                navigationPanel.Dispose();
                hideTimer.Dispose();
                shrinkTimer.Dispose();
            }
            
            // Crear nuevo panel
            CreateNavigationPanel();
        }

        private void HomeButton_Click(object? sender, EventArgs e)
        {
            if (webView21?.CoreWebView2 != null)
            {
                // Returns to tenant selection with disabled_auto_connect=1 in the query; the null
                // check makes a click before the engine exists do nothing.
                webView21.CoreWebView2.Navigate("https://classes.example/select-tenants?disabled_auto_connect=1");
            }
        }

        private void BackButton_Click(object? sender, EventArgs e)
        {
            if (webView21?.CoreWebView2 != null)
            {
                webView21.CoreWebView2.GoBack();
            }
        }
        
        // Método de prueba para verificar que el panel se puede mostrar
        public void TestShowNavigationPanel()
        {
            // Public entry that creates and shows the panel like ShowNavigationPanel, but leaves
            // the hide timer alone and ignores any exception.
            try
            {
                if (navigationPanel == null)
                {
                    CreateNavigationPanel();
                }
                
                if (navigationPanel != null)
                {
                    navigationPanel.Visible = true;
                    navigationPanel.BringToFront();
                }
            }
            catch (Exception)
            {
            }
        }
        

    }
}
