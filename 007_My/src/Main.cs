/*
 * Copies inventory movement records, one day at a time, from a cloud source into the movsinv table
 * of a SQL database, using a form with a start and an end date. Main points the shared
 * SQLServerTools at the configured connection and shows the form. The accept button starts a
 * worker thread that walks the days and calls importaAzure for each day. importaAzure fetches that
 * day's records from the highest RowKey already stored and passes each to the movsinvGlobo method,
 * which inserts it only if its RowKey is new. Status text reaches the form through Invoke.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using SQLCloud;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Text;
using System.Threading;
using System.Windows.Forms;

public class MainClass : Form
{

    public string ConnectionString = "";
    /// <summary>
    /// One instance serves every query and insert of the form, including its insert builder state,
    /// so it is reset before each new insert.
    /// </summary>
    public SQLCloud.SQLServerTools sql = new SQLCloud.SQLServerTools();

    /// <summary>
    /// The running import thread, or null before the first import; cancel and Dispose abort it.
    /// </summary>
    public Thread tr;

    /// <summary>
    /// The reporting database's connection string, from the setting powerBiConnectionString.
    /// </summary>
    public string powerBiConnectionString = System.Configuration.ConfigurationManager.AppSettings["powerBiConnectionString"];

    public void Main()
    {
        // The connection is set before the form is built, so it is in place before accept can
        // start an import.
        sql.SetConnection(powerBiConnectionString);

        try
        {
            InitializeComponent();
            Show();
        }
        catch (Exception ex)
        {
            Console.WriteLine("Error al importar: " + ex.ToString());
        }

    }



    private void btnAceptar_Click(object sender, EventArgs e)
    {

        // Disabling accept keeps a second import thread from starting while one runs;
        // iniciaImportacion re-enables it when it finishes or fails.
        btnAceptar.Enabled = false;

        try
        {
            tr = new Thread(iniciaImportacion);
            tr.Start();
        }
        catch (Exception ex)
        {
            Console.WriteLine("Error al iniciar el hilo: " + ex.ToString());
        }


    }

    private void btnCancelar_Click(object sender, EventArgs e)
    {
        if (tr != null)
            tr.Abort();
        Close();
    }

    public void iniciaImportacion()
    {
        DateTime fechaIni;

        // The form's controls are read and set on the form's own thread.
        fechaIni = (DateTime)Invoke(new Func<DateTime>(() => DateTimePicker1.Value));

        Invoke(new Action(() => txtMensajes.Text = "Inicia proceso de importación..."));

        while (true)
        {
            try
            {
                // The day's text form, yyyy-MM-dd, is both the PartitionKey filter for the fetch
                // and the key searched in the local table.
                importaAzure(fechaIni.ToString("yyyy-MM-dd"));
                fechaIni = fechaIni.AddDays(1);

                // Only the dates are compared, so the end day is imported whatever the time of
                // day of either picker.
                int result = DateTime.Compare(fechaIni.Date, ((DateTime)Invoke(new Func<DateTime>(() => DateTimePicker2.Value))).Date);

                // Leaving the loop this way, or on an error below, re-enables the accept button.
                if (result > 0)
                {
                    Invoke(new Action(() => txtMensajes.Text = "Proceso terminado..."));
                    Invoke(new Action(() => btnAceptar.Enabled = true));
                    break;
                }
            }
            catch (Exception ex) when (!(ex is ThreadAbortException))
            {
                // The filter lets ThreadAbortException pass, so cancelling or closing the form
                // ends the thread without writing an error to the form.
                Console.WriteLine("Error en iniciaImportacion: " + ex.ToString());
                // The import stops at the day that failed, with its error shown; pressing accept
                // again imports the range again, skipping the rows already stored.
                Invoke(new Action(() => txtMensajes.Text = "Error en iniciaImportacion: " + ex.Message));
                Invoke(new Action(() => btnAceptar.Enabled = true));
                break;
            }
        }
    }

    public void importaAzure(string fechaImportacion)
    {
        int totalPrevio;
        DataTable fm;
        // One fetcher per day; its ContinuationTocken decides whether the fetch below runs again.
        movsinvGlobo c = new movsinvGlobo();
        List<movsinvGlobo> registros;
        totalPrevio = 0;

        // MAX over no matching rows still returns one row, holding NULL, so a day with nothing
        // stored fetches the whole partition below.
        fm = sql.SQLTable("SELECT MAX(RowKey) As RowKey FROM movsinv WHERE PartitionKey = '" + fechaImportacion + "'", sql.ConnectionString());

        while (true)
        {
            if (Information.IsDBNull(fm.Rows[0]["RowKey"]))
            {
                registros = c.obtenermovsinvGlobo("PartitionKey eq '" + fechaImportacion + "'");
            }
            else
            {
                // Using ge rather than gt re-fetches the highest stored row too; the existence
                // check in movsinvGlobo skips it.
                registros = c.obtenermovsinvGlobo("PartitionKey eq '" + fechaImportacion + "'" + " and RowKey ge '" + fm.Rows[0]["RowKey"] + "'");
            };

            foreach (movsinvGlobo r in registros)
            {
                // Calls this form's method movsinvGlobo, which takes a record, not the type's
                // constructor.
                string resultado = movsinvGlobo(r);
                if (resultado != "Ok.")
                {
                    // The first failing row ends this day's import and leaves its later rows
                    // unstored. importaAzure then returns normally, so iniciaImportacion goes on
                    // to the next day.
                    Invoke(new Action(() => txtMensajes.Text = resultado));
                    Console.WriteLine(resultado);
                    return;
                }
            }

            Application.DoEvents();
            // The fetch and store repeat until the fetcher reports no continuation token. The
            // RowKey filter is built from the maximum read once, before the loop.
            if (c.ContinuationTocken == null)
                break;
        }
    }

    public string movsinvGlobo(movsinvGlobo r)
    {
        SQLCloud.GlobalFunctions fg = new SQLCloud.GlobalFunctions();
        int i = 0;

        // Doubling each single quote keeps a RowKey such as O'x inside the SQL string literal as
        // O''x. The lookup matches RowKey alone, in any partition.
        var fm = sql.SQLTable("SELECT RowKey FROM movsinv WHERE RowKey = '" + (r.RowKey == null ? r.RowKey : r.RowKey.Replace("'", "''")) + "'", sql.ConnectionString());

        // A RowKey that is already stored writes nothing and counts as success, so importing a
        // range again adds only the new rows.
        if (fm.Rows.Count == 0)
        {
            // Reset clears the fields of the previous insert, so they are not carried into this
            // one.
            sql.Reset();
            sql.CreateInsert("movsinv");
            sql.AddField("PartitionKey", r.PartitionKey);
            sql.AddField("RowKey", r.RowKey);
            sql.AddField("rfc", r.rfc);
            sql.AddField("areadenegocio", r.areadenegocio);
            sql.AddField("dispositivo", r.dispositivo);
            sql.AddField("consec", r.consec);
            sql.AddField("usuarionombre", r.usuarionombre);
            sql.AddField("tipodescripcion", r.tipodescripcion);
            sql.AddField("operacion", r.operacion);
            sql.AddField("movimiento", r.movimiento);
            sql.AddField("ent_sal", r.ent_sal);
            sql.AddField("tipo_movim", r.tipo_movim);
            sql.AddField("no_referen", r.no_referen);
            sql.AddField("articulo", r.articulo);
            sql.AddField("descripcion", r.descripcion);
            // Every hyphen is removed before storing, so a value like 12-34 is stored as 1234.
            sql.AddField("f_movim", r.f_movim.Replace("-", ""));
            sql.AddField("hora", r.hora);
            decimal cantidad = fg.Val2(r.cantidad);
            // cantidad, exist_alm and precio_vta are stored as the record's own values. costo,
            // costoPromedio, existencia, valor, prcantidad, por_costea, id_salida and id_entrada
            // are stored as the double of fg.Val2's result.
            sql.AddField("cantidad", r.cantidad);
            decimal costo = fg.Val2(r.costo);
            sql.AddField("costo", Convert.ToDouble(costo));
            decimal costoPromedio = fg.Val2(r.costoPromedio);
            sql.AddField("costoPromedio", Convert.ToDouble(costoPromedio));
            decimal existencia = fg.Val2(r.existencia);
            sql.AddField("existencia", Convert.ToDouble(existencia));
            decimal valor = fg.Val2(r.valor);
            sql.AddField("valor", Convert.ToDouble(valor));
            decimal exist_alm = fg.Val2(r.exist_alm);
            decimal precio_vta = fg.Val2(r.precio_vta);
            sql.AddField("almacen", r.almacen);
            sql.AddField("partida", r.partida);
            decimal por_costea;
            decimal id_salida = fg.Val2(r.id_salida);
            decimal id_entrada = fg.Val2(r.id_entrada);
            sql.AddField("cerrado", r.cerrado);
            sql.AddField("usuario", r.usuario);
            sql.AddField("usufecha", r.usufecha);
            sql.AddField("usuhora", r.usuHora);
            sql.AddField("claveadd", r.claveadd);
            decimal prcantidad = fg.Val2(r.prcantidad);
            sql.AddField("prcantidad", Convert.ToDouble(prcantidad));
            sql.AddField("reordena", r.reordena);
            sql.AddField("exist_alm", r.exist_alm);
            sql.AddField("precio_vta", r.precio_vta);
            por_costea = fg.Val2(r.por_costea);
            sql.AddField("por_costea", Convert.ToDouble(por_costea));
            sql.AddField("id_salida", Convert.ToDouble(id_salida));
            sql.AddField("id_entrada", Convert.ToDouble(id_entrada));
            // CreateQuery builds the insert from the table and fields added since Reset.
            string res = sql.SQLExec(sql.CreateQuery());
            Invoke(new Action(() => txtMensajes.Text = "Salva registros:" + res + " -->" + r.RowKey));
            // Success is a result that begins with "Ok."; any other text comes back prefixed with
            // "Error: ".
            if (res.Substring(0, 3) != "Ok.")
                return "Error: " + res;
        };
        return "Ok.";

       
    }

 

    

    #region "Código generado por el diseñador Windows Forms "

    //Descartar invalida el formulario para limpiar la lista de componentes.
    [DebuggerNonUserCode()]
    protected override void Dispose(bool disposing)
    {
        // finally runs base.Dispose even if aborting the thread or disposing the components
        // throws.
        try
        {
            // The import thread touches the form, so it ends with it.
            if (tr != null)
                tr.Abort();
            if (disposing && !(components == null))
            {
                components.Dispose();
            }
        }
        finally
        {
            base.Dispose(disposing);
        }
    }

    //Requerido por el Diseñador de Windows Forms
    private System.ComponentModel.IContainer components;
    /// <summary>
    /// The attribute ties this field to the property named in it, through which the rest of the
    /// form reaches the control.
    /// </summary>
    [System.Runtime.CompilerServices.AccessedThroughProperty("Label1")]
    private Label _Label1;

    [System.Runtime.CompilerServices.AccessedThroughProperty("Label2")]
    private Label _Label2;

    [System.Runtime.CompilerServices.AccessedThroughProperty("DateTimePicker1")]
    private DateTimePicker _DateTimePicker1;

    [System.Runtime.CompilerServices.AccessedThroughProperty("DateTimePicker2")]
    private DateTimePicker _DateTimePicker2;

    [System.Runtime.CompilerServices.AccessedThroughProperty("btnAceptar")]
    private Button _btnAceptar;

    [System.Runtime.CompilerServices.AccessedThroughProperty("btnCancelar")]
    private Button _btnCancelar;

    [System.Runtime.CompilerServices.AccessedThroughProperty("txtMensajes")]
    private TextBox _txtMensajes;

    //NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    //Puede modificarse utilizando el Diseñador de Windows Forms.
    //No lo modifique con el editor de código.
    [DebuggerStepThrough()]
    private void InitializeComponent()
    {
        Label1 = new Label();
        Label2 = new Label();
        DateTimePicker1 = new DateTimePicker();
        DateTimePicker2 = new DateTimePicker();
        btnAceptar = new Button();
        btnCancelar = new Button();
        txtMensajes = new TextBox();

        SuspendLayout();

        Label1.AutoSize = true;
        Label1.Location = new Point(34, 28);
        Label1.Name = "Label1";
        Label1.Size = new Size(105, 23);
        Label1.TabIndex = 0;
        Label1.Text = "Fecha inicial";

        Label2.AutoSize = true;
        Label2.Location = new Point(34, 71);
        Label2.Name = "Label2";
        Label2.Size = new Size(93, 23);
        Label2.TabIndex = 1;
        Label2.Text = "Fecha final";

        DateTimePicker1.Location = new Point(174, 28);
        DateTimePicker1.Name = "DateTimePicker1";
        DateTimePicker1.Size = new Size(354, 28);
        DateTimePicker1.TabIndex = 2;

        DateTimePicker2.Location = new Point(174, 71);
        DateTimePicker2.Name = "DateTimePicker2";
        DateTimePicker2.Size = new Size(354, 28);
        DateTimePicker2.TabIndex = 3;

        btnAceptar.Location = new Point(38, 126);
        btnAceptar.Name = "btnAceptar";
        btnAceptar.Size = new Size(230, 77);
        btnAceptar.TabIndex = 4;
        btnAceptar.Text = "&Aceptar";
        btnAceptar.UseVisualStyleBackColor = true;

        btnCancelar.Location = new Point(298, 126);
        btnCancelar.Name = "btnCancelar";
        btnCancelar.Size = new Size(230, 77);
        btnCancelar.TabIndex = 5;
        btnCancelar.Text = "&Cancelar";
        btnCancelar.UseVisualStyleBackColor = true;

        txtMensajes.Location = new Point(38, 229);
        txtMensajes.Multiline = true;
        txtMensajes.Name = "txtMensajes";
        txtMensajes.Size = new Size(490, 263);
        txtMensajes.TabIndex = 6;

        AutoScaleDimensions = new SizeF(9.0f, 22.0f);

        AutoScaleMode = AutoScaleMode.Font;
        BackColor = Color.White;

        ClientSize = new Size(568, 520);
        Controls.Add(txtMensajes);
        Controls.Add(btnCancelar);
        Controls.Add(btnAceptar);
        Controls.Add(DateTimePicker2);
        Controls.Add(DateTimePicker1);
        Controls.Add(Label2);
        Controls.Add(Label1);

        Font = new Font("Arial Narrow", 10.8f, FontStyle.Bold, GraphicsUnit.Point, (byte)0);
        Margin = new Padding(3, 4, 3, 4);
        Name = "MainClass";
        Text = "Importar Datos de la nube";
        StartPosition = FormStartPosition.CenterScreen;

        ResumeLayout(false);
        PerformLayout();
    }


    internal virtual Label Label1
    {
        [DebuggerNonUserCode()]
        get
        {
            return _Label1;
        }

        // Synchronized makes the setter lock on the form instance, so two of these setters can't
        // run at once.
        [DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        set
        {
            _Label1 = value;
        }
    }

    internal virtual Label Label2
    {
        [DebuggerNonUserCode()]
        get
        {
            return _Label2;
        }

        [DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        set
        {
            _Label2 = value;
        }
    }

    internal virtual DateTimePicker DateTimePicker1
    {
        [DebuggerNonUserCode()]
        get
        {
            return _DateTimePicker1;
        }

        [DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        set
        {
            _DateTimePicker1 = value;
        }
    }

    internal virtual DateTimePicker DateTimePicker2
    {
        [DebuggerNonUserCode()]
        get
        {
            return _DateTimePicker2;
        }

        [DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        set
        {
            _DateTimePicker2 = value;
        }
    }

    /// <summary>
    /// Setting the button detaches btnAceptar_Click from the old button and attaches it to the new
    /// one. The -= works because a new delegate for the same method and instance compares equal to
    /// the one added earlier.
    /// </summary>
    internal virtual Button btnAceptar
    {
        [DebuggerNonUserCode()]
        get
        {
            return _btnAceptar;
        }

        [DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        set
        {
            EventHandler handler = new EventHandler(btnAceptar_Click);
            if (_btnAceptar != null)
            {
                _btnAceptar.Click -= handler;
            }

            _btnAceptar = value;
            if (_btnAceptar != null)
            {
                _btnAceptar.Click += handler;
            }
        }
    }

    /// <summary>
    /// Same rewiring as btnAceptar, for btnCancelar_Click.
    /// </summary>
    internal virtual Button btnCancelar
    {
        [DebuggerNonUserCode()]
        get
        {
            return _btnCancelar;
        }

        [DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        set
        {
            EventHandler handler = new EventHandler(btnCancelar_Click);
            if (_btnCancelar != null)
            {
                _btnCancelar.Click -= handler;
            }

            _btnCancelar = value;
            if (_btnCancelar != null)
            {
                _btnCancelar.Click += handler;
            }
        }
    }

    internal virtual TextBox txtMensajes
    {
        [DebuggerNonUserCode()]
        get
        {
            return _txtMensajes;
        }

        [DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        set
        {
            _txtMensajes = value;
        }
    }
    #endregion
}

/// <summary>
/// A TextWriter that appends all written text to a TextBox. The constructor's cast throws
/// InvalidCastException for any control that is not a TextBox. AppendText is called directly, so
/// writes must come from the thread that owns the box.
/// </summary>
public class ControlWriter : System.IO.TextWriter
{
    private TextBox textbox;
    public ControlWriter(Control textbox)
    {
        this.textbox = (TextBox)textbox;
    }

    /// <summary>
    /// A single character is appended as a one-character string.
    /// </summary>
    public override void Write(char value)
    {
        textbox.AppendText(Conversions.ToString(value));
    }

    public override void Write(string value)
    {
        textbox.AppendText(value);
    }

    /// <summary>
    /// Always ends the line with "\r\n", whatever the writer's NewLine property holds.
    /// </summary>
    public override void WriteLine(string value)
    {
        textbox.AppendText(value + "\r\n");
    }


    /// <summary>
    /// None of the overrides here use the encoding; they pass strings straight to the box.
    /// </summary>
    public override Encoding Encoding
    {
        get
        {
            return Encoding.ASCII;
        }
    }
}
